/*
 * Shared by the native stand-ins (kernel32.c, psapi.c): values of Linux's /proc files.
 */
#ifndef PROCFS_H
#define PROCFS_H
#include <stdio.h>
#include <string.h>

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

#endif
