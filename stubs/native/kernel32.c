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

#include "procfs.h"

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

/*
 * GetShortPathName (067): a path here has no short (8.3) form, so the short path is the path
 * itself, given as Windows gives it: a path that does not exist fails (0); a buffer of fewer
 * characters than the path and its terminating zero gets nothing and the size needed.
 */
unsigned int GetShortPathName(const char *path, char *buffer, unsigned int size)
{
    size_t length = strlen(path);
    if (access(path, F_OK) != 0)
        return 0;
    if (size <= length)
        return length + 1;
    strcpy(buffer, path);
    return length;
}

/*
 * The profile (INI) file calls of 012 (AppInit): GetPrivateProfileStringA and
 * WritePrivateProfileStringA of one key, as Windows does them: section and key names in any case,
 * the value without surrounding blanks or quotes; a missing file, section or key gives the
 * default. Writing replaces the key's line, or adds the key at the end of its section, or the
 * section at the end of the file (made when absent). A path's backslashes are slashes here.
 */
#define INI_LINE 4096

static char *ini_trim(char *s)
{
    char *end;
    while (*s == ' ' || *s == '\t')
        s++;
    end = s + strlen(s);
    while (end > s && strchr(" \t\r\n", end[-1]))
        *--end = 0;
    return s;
}

static FILE *ini_open(const char *file, const char *mode)
{
    char path[4096], *p;
    strncpy(path, file, sizeof path - 1);
    path[sizeof path - 1] = 0;
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    return fopen(path, mode);
}

/* Whether a line (trimmed) opens a section; its name then is in *name. */
static int ini_section(char *line, char **name)
{
    char *end = strchr(line, ']');
    if (line[0] != '[' || end == NULL)
        return 0;
    *end = 0;
    *name = ini_trim(line + 1);
    return 1;
}

/* The value of a "key=value" line whose key is the one asked for, else NULL. */
static char *ini_value(char *line, const char *key)
{
    char *equals = strchr(line, '=');
    if (equals == NULL)
        return NULL;
    *equals = 0;
    if (strcasecmp(ini_trim(line), key) != 0)
        return NULL;
    return ini_trim(equals + 1);
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *buffer, unsigned int size, const char *file)
{
    char line[INI_LINE], *name, *value = NULL, found[INI_LINE];
    int in_section = 0;
    size_t length;
    FILE *f = ini_open(file, "r");
    while (f != NULL && value == NULL && fgets(line, sizeof line, f) != NULL) {
        char *text = ini_trim(line);
        if (ini_section(text, &name))
            in_section = strcasecmp(name, section) == 0;
        else if (in_section && (value = ini_value(text, key)) != NULL)
            strcpy(found, value);
    }
    if (f != NULL)
        fclose(f);
    if (value != NULL) {
        value = found;
        length = strlen(value);
        if (length >= 2 && (value[0] == '"' || value[0] == '\'') && value[length - 1] == value[0]) {
            value[length - 1] = 0;
            value++;
        }
    } else {
        strncpy(found, def != NULL ? def : "", sizeof found - 1);
        found[sizeof found - 1] = 0;
        value = ini_trim(found);
    }
    if (size == 0)
        return 0;
    strncpy(buffer, value, size - 1);
    buffer[size - 1] = 0;
    return (unsigned int)strlen(buffer);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char line[INI_LINE], copy[INI_LINE], *name, *text = NULL;
    size_t length = 0, insert = (size_t)-1, replace_end = 0, end = 0;
    int in_section = 0;
    FILE *f = ini_open(file, "rb");
    /* The file in memory; insert is where the key's line goes, replace_end where the old line ends. */
    if (f != NULL) {
        while (fgets(line, sizeof line, f) != NULL) {
            size_t n = strlen(line);
            text = realloc(text, length + n + 1);
            memcpy(text + length, line, n + 1);
            strcpy(copy, line);
            if (ini_section(ini_trim(copy), &name)) {
                if (in_section && insert == (size_t)-1)
                    insert = replace_end = end;
                in_section = strcasecmp(name, section) == 0;
                if (in_section)
                    end = length + n;
            } else if (in_section && insert == (size_t)-1) {
                strcpy(copy, line);
                if (ini_value(copy, key) != NULL) {
                    insert = length;
                    replace_end = length + n;
                } else if (*ini_trim(copy))
                    end = length + n;
            }
            length += n;
        }
        fclose(f);
    }
    if (in_section && insert == (size_t)-1)
        insert = replace_end = end;
    f = ini_open(file, "wb");
    if (f == NULL) {
        free(text);
        return 0;
    }
    if (insert == (size_t)-1) {
        /* No such section: it goes at the end, after a line break when the file lacks one. */
        fwrite(text, 1, length, f);
        if (length > 0 && text[length - 1] != '\n')
            fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    } else {
        fwrite(text, 1, insert, f);
        if (insert > 0 && text[insert - 1] != '\n')
            fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value);
        fwrite(text + replace_end, 1, length - replace_end, f);
    }
    free(text);
    return fclose(f) == 0;
}

/* Sleep (015's semaphore file retries): waits the milliseconds given. */
#include <unistd.h>

void Sleep(unsigned int milliseconds)
{
    usleep((useconds_t)milliseconds * 1000);
}

/*
 * LoadLibraryEx (062 loads the scanner driver's configuration library, ScannerConfig.dll, as it
 * starts, and keeps only the handle): no Windows library is here to load, so it fails, as
 * Windows does for a missing module (ERROR_MOD_NOT_FOUND), with no module (0).
 */
#include <errno.h>

#define ERROR_MOD_NOT_FOUND 126

intptr_t LoadLibraryExW(const unsigned short *name, intptr_t file, unsigned int flags)
{
    errno = ERROR_MOD_NOT_FOUND;
    return 0;
}
