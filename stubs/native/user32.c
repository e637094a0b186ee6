/*
 * Stands in for user32.dll: RegisterWindowMessageA (009's window, for the theme-change message)
 * and PostMessage (009 tells the program that started it, by the window it named, that it has
 * ended; 048 calls it by its ANSI name, PostMessageA). A registered message's number is the same in every process for the same name, in any
 * case, within the range 0xC000-0xFFFF, as Windows gives it. No window of another program can be
 * reached here: posting fails with "invalid window handle".
 */
#include <ctype.h>
#include <errno.h>
#include <stddef.h>
#include <stdint.h>

#define ERROR_INVALID_WINDOW_HANDLE 1400

unsigned int RegisterWindowMessageA(const char *name)
{
    unsigned int hash = 5381;
    if (name == NULL || *name == 0)
        return 0;
    for (; *name; name++)
        hash = hash * 33 + (unsigned char)tolower((unsigned char)*name);
    return 0xC000 + hash % 0x4000;
}

int PostMessage(intptr_t window, unsigned int message, intptr_t wparam, intptr_t lparam)
{
    errno = ERROR_INVALID_WINDOW_HANDLE;
    return 0;
}

int PostMessageA(intptr_t window, unsigned int message, intptr_t wparam, intptr_t lparam)
{
    return PostMessage(window, message, wparam, lparam);
}
