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
