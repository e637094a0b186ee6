/*
 * Stands in for kernel32.dll: GetSystemDirectory (006 looks there for the Services console,
 * mmc.exe). The folder of this machine's system programs is /usr/bin.
 */
#include <string.h>

#define SYSTEM_DIRECTORY "/usr/bin"

unsigned int GetSystemDirectory(char *buffer, unsigned int size)
{
    if (size <= strlen(SYSTEM_DIRECTORY))
        return sizeof SYSTEM_DIRECTORY; /* the size needed, with the terminating zero */
    strcpy(buffer, SYSTEM_DIRECTORY);
    return sizeof SYSTEM_DIRECTORY - 1;
}

/*
 * The process and memory calls of 049's LowMemoryChecker: the process's pseudo handle, the
 * program's module and file (the .exe that mono runs), and the memory figures of this machine
 * (/proc/meminfo; the page file is memory plus swap) and of this process's address space.
 */
#include <stdio.h>
#include <stdint.h>
#include <strings.h>
#include <stdlib.h>
#include <sys/resource.h>
#include <unistd.h>

#define PROGRAM_MODULE 0x400000 /* the program's module handle */

typedef struct {
    unsigned int dwLength, dwMemoryLoad;
    unsigned long long ullTotalPhys, ullAvailPhys, ullTotalPageFile, ullAvailPageFile;
    unsigned long long ullTotalVirtual, ullAvailVirtual, ullAvailExtendedVirtual;
} MEMORYSTATUSEX;

intptr_t GetCurrentProcess(void)
{
    return -1;
}

/* Only the program's own module (no name) is known; a named module is not found. */
intptr_t GetModuleHandleA(const char *name)
{
    return name == NULL ? PROGRAM_MODULE : 0;
}

unsigned int GetModuleFileNameA(intptr_t module, char *buffer, unsigned int size)
{
    char cmdline[4096], path[4096] = "";
    size_t n = 0, i;
    FILE *f = fopen("/proc/self/cmdline", "r");
    if ((int)module != 0 && (int)module != PROGRAM_MODULE)
        return 0;
    if (f != NULL) {
        n = fread(cmdline, 1, sizeof cmdline - 1, f);
        fclose(f);
    }
    cmdline[n] = 0;
    /* The first argument that is an .exe is the program; else the process's own file. */
    for (i = 0; i < n; i += strlen(cmdline + i) + 1) {
        size_t len = strlen(cmdline + i);
        if (len > 4 && strcasecmp(cmdline + i + len - 4, ".exe") == 0) {
            realpath(cmdline + i, path);
            break;
        }
    }
    if (path[0] == 0)
        path[readlink("/proc/self/exe", path, sizeof path - 1)] = 0;
    if (size == 0)
        return 0;
    strncpy(buffer, path, size - 1);
    buffer[size - 1] = 0;
    return (unsigned int)strlen(buffer);
}

/* A value of /proc/meminfo or /proc/self/status, in bytes (the files give kB). */
static unsigned long long proc_value(const char *file, const char *name)
{
    char line[256];
    unsigned long long kb = 0;
    size_t len = strlen(name);
    FILE *f = fopen(file, "r");
    if (f == NULL)
        return 0;
    while (fgets(line, sizeof line, f) != NULL)
        if (strncmp(line, name, len) == 0 && line[len] == ':') {
            sscanf(line + len + 1, "%llu", &kb);
            break;
        }
    fclose(f);
    return kb * 1024;
}

int GlobalMemoryStatusEx(MEMORYSTATUSEX *status)
{
    struct rlimit limit;
    if (status->dwLength < sizeof *status)
        return 0;
    status->ullTotalPhys = proc_value("/proc/meminfo", "MemTotal");
    status->ullAvailPhys = proc_value("/proc/meminfo", "MemAvailable");
    status->dwMemoryLoad = status->ullTotalPhys == 0 ? 0 :
        (unsigned int)(100 - status->ullAvailPhys * 100 / status->ullTotalPhys);
    status->ullTotalPageFile = status->ullTotalPhys + proc_value("/proc/meminfo", "SwapTotal");
    status->ullAvailPageFile = status->ullAvailPhys + proc_value("/proc/meminfo", "SwapFree");
    /* The process's address space: its limit, else the 128 TB of a 64-bit process. */
    status->ullTotalVirtual = getrlimit(RLIMIT_AS, &limit) == 0 && limit.rlim_cur != RLIM_INFINITY ?
        limit.rlim_cur : 1ULL << 47;
    status->ullAvailVirtual = status->ullTotalVirtual - proc_value("/proc/self/status", "VmSize");
    status->ullAvailExtendedVirtual = 0;
    return 1;
}
