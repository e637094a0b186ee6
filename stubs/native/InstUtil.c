/*
 * Stands in for InstUtil.dll, the product's native installation helper (used by 008's support
 * report). Only IsServiceRunning is called: it gives a Windows service's display name and tells
 * whether it runs. Here a service runs when the program or kernel module that does its work on
 * this machine does: the Server service (file sharing) is Samba's smbd, the Workstation service
 * (the client of shared folders) is the kernel's cifs module. Any other name is looked for as a
 * process of that name.
 */
#include <dirent.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define DISPLAY_NAME_CHARS 1024 /* the caller's buffer */

static const struct { const char *name, *display, *process, *module; } services[] = {
    { "lanmanserver", "Server", "smbd", NULL },
    { "lanmanworkstation", "Workstation", NULL, "cifs" },
};

static int process_runs(const char *process)
{
    DIR *proc = opendir("/proc");
    struct dirent *entry;
    int found = 0;
    if (!proc)
        return 0;
    while (!found && (entry = readdir(proc)) != NULL) {
        char path[300], comm[64] = "";
        FILE *f;
        if (entry->d_name[0] < '0' || entry->d_name[0] > '9')
            continue;
        snprintf(path, sizeof path, "/proc/%s/comm", entry->d_name);
        if ((f = fopen(path, "r")) == NULL)
            continue;
        if (fgets(comm, sizeof comm, f))
            comm[strcspn(comm, "\n")] = 0;
        fclose(f);
        found = strcmp(comm, process) == 0;
    }
    closedir(proc);
    return found;
}

int IsServiceRunning(const char *service, char *display_name)
{
    const char *display = service, *process = service, *module = NULL;
    char path[300];
    size_t i;
    for (i = 0; i < sizeof services / sizeof services[0]; i++) {
        if (strcasecmp(service, services[i].name) == 0) {
            display = services[i].display;
            process = services[i].process;
            module = services[i].module;
        }
    }
    snprintf(display_name, DISPLAY_NAME_CHARS, "%s", display);
    if (module) {
        snprintf(path, sizeof path, "/sys/module/%s", module);
        if (access(path, F_OK) == 0)
            return 1;
    }
    return process != NULL && process_runs(process);
}
