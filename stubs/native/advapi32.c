/*
 * Stands in for the service control manager of advapi32.dll (used by 006's WindowsService, by the
 * ServiceController stand-in in stubs/ServiceControl and by the InstallUtil stand-in). A service
 * of this machine is a program that mono-service runs. The service database is the folder
 * "services" beside the machine registry (MONO_REGISTRY_PATH, ./start: var/services): one folder
 * per service, with one file per setting (DisplayName, ImagePath, ObjectName, Description, StartType).
 * A running service's mono-service keeps its process id in the file "lock" of that folder.
 * Strings are the platform's (UTF-8), as Mono passes and reads them for Ansi and Auto.
 */
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>

#define MONO_SERVICE "/usr/lib/mono/4.5/mono-service.exe"
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MORE_DATA 234
#define ERROR_SERVICE_ALREADY_RUNNING 1056
#define ERROR_SERVICE_DOES_NOT_EXIST 1060
#define ERROR_SERVICE_NOT_ACTIVE 1062
#define ERROR_SERVICE_EXISTS 1073
#define SERVICE_WIN32_OWN_PROCESS 0x10
#define SERVICE_STOPPED 1
#define SERVICE_STOP_PENDING 3
#define SERVICE_RUNNING 4
#define SERVICE_ACCEPT_STOP 1

typedef struct { int type, state, accepted, exit_code, specific_exit_code, check_point, wait_hint; } SERVICE_STATUS;
typedef struct { char *name, *display_name; SERVICE_STATUS status; } ENUM_SERVICE_STATUS;
typedef struct {
    int type, start_type, error_control;
    char *binary_path, *load_order_group;
    int tag_id;
    char *dependencies, *start_name, *display_name;
} QUERY_SERVICE_CONFIG;
typedef struct { char *description; } SERVICE_DESCRIPTION;
typedef struct { char name[256]; } SERVICE;

static SERVICE manager; /* the one service control manager: a handle with no name */

static void path_of(char *path, size_t size, const char *service, const char *file)
{
    const char *registry = getenv("MONO_REGISTRY_PATH");
    snprintf(path, size, "%s/../services%s%s%s%s", registry ? registry : "/usr/share/.mono/registry",
             service ? "/" : "", service ? service : "", file ? "/" : "", file ? file : "");
}

static int read_setting(const SERVICE *service, const char *file, char *value, size_t size)
{
    char path[1024];
    FILE *f;
    size_t n = 0;
    path_of(path, sizeof path, service->name, file);
    if ((f = fopen(path, "r")) != NULL) {
        n = fread(value, 1, size - 1, f);
        fclose(f);
    }
    value[n] = 0;
    return f != NULL;
}

static void write_setting(const SERVICE *service, const char *file, const char *value)
{
    char path[1024];
    FILE *f;
    if (value == NULL)
        return; /* no change */
    path_of(path, sizeof path, service->name, file);
    if ((f = fopen(path, "w")) != NULL) {
        fputs(value, f);
        fclose(f);
    }
}

/* The process id of the service's mono-service while it runs, else 0. */
static pid_t running(const SERVICE *service)
{
    char pid[32];
    pid_t p;
    if (!read_setting(service, "lock", pid, sizeof pid))
        return 0;
    p = (pid_t)atoi(pid);
    return p > 0 && kill(p, 0) == 0 ? p : 0;
}

static void status_of(const SERVICE *service, SERVICE_STATUS *status)
{
    memset(status, 0, sizeof *status);
    status->type = SERVICE_WIN32_OWN_PROCESS;
    status->state = running(service) ? SERVICE_RUNNING : SERVICE_STOPPED;
    status->accepted = status->state == SERVICE_RUNNING ? SERVICE_ACCEPT_STOP : 0;
}

/* Copies a string to the end of a caller's buffer, below *end; NULL when it does not fit. */
static char *place(char **end, char *floor, const char *value)
{
    size_t n = strlen(value) + 1;
    if (*end - floor < (long)n)
        return NULL;
    *end -= n;
    return memcpy(*end, value, n);
}

void *OpenSCManager(const char *machine, const char *database, int access)
{
    return &manager;
}

void *OpenService(void *manager_handle, const char *name, int access)
{
    SERVICE *service;
    char path[1024];
    struct stat st;
    path_of(path, sizeof path, name, NULL);
    if (strlen(name) >= sizeof service->name || stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) {
        errno = ERROR_SERVICE_DOES_NOT_EXIST;
        return NULL;
    }
    service = calloc(1, sizeof *service);
    strcpy(service->name, name);
    return service;
}

void *CreateService(void *manager_handle, const char *name, const char *display_name, int access, int type,
                    int start_type, int error_control, const char *binary_path, const char *load_order_group,
                    int *tag_id, const char *dependencies, const char *start_name, const char *password)
{
    SERVICE *service;
    char path[1024];
    path_of(path, sizeof path, NULL, NULL);
    mkdir(path, 0755);
    path_of(path, sizeof path, name, NULL);
    if (strlen(name) >= sizeof service->name || mkdir(path, 0755) != 0) {
        errno = ERROR_SERVICE_EXISTS;
        return NULL;
    }
    service = calloc(1, sizeof *service);
    strcpy(service->name, name);
    write_setting(service, "DisplayName", display_name ? display_name : name);
    write_setting(service, "ImagePath", binary_path);
    write_setting(service, "ObjectName", start_name ? start_name : "LocalSystem");
    snprintf(path, sizeof path, "%d", start_type);
    write_setting(service, "StartType", path);
    return service;
}

int DeleteService(SERVICE *service)
{
    static const char *files[] = { "DisplayName", "ImagePath", "ObjectName", "Description", "StartType" };
    char path[1024];
    size_t i;
    for (i = 0; i < sizeof files / sizeof files[0]; i++) {
        path_of(path, sizeof path, service->name, files[i]);
        unlink(path);
    }
    path_of(path, sizeof path, service->name, NULL);
    rmdir(path);
    return 1;
}

int CloseServiceHandle(SERVICE *handle)
{
    if (handle != &manager)
        free(handle);
    return 1;
}

int QueryServiceConfigW(SERVICE *service, QUERY_SERVICE_CONFIG *config, int size, int *needed)
{
    char binary_path[1024], start_name[256], display_name[256], start_type[16];
    char *end = (char *)config + size;
    read_setting(service, "ImagePath", binary_path, sizeof binary_path);
    read_setting(service, "ObjectName", start_name, sizeof start_name);
    read_setting(service, "DisplayName", display_name, sizeof display_name);
    *needed = (int)(sizeof *config + strlen(binary_path) + strlen(start_name) + strlen(display_name) + 4);
    if (size < *needed) {
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    memset(config, 0, sizeof *config);
    config->type = SERVICE_WIN32_OWN_PROCESS;
    config->start_type = read_setting(service, "StartType", start_type, sizeof start_type) ? atoi(start_type) : 2; /* automatic */
    config->error_control = 1;
    config->binary_path = place(&end, (char *)(config + 1), binary_path);
    config->start_name = place(&end, (char *)(config + 1), start_name);
    config->display_name = place(&end, (char *)(config + 1), display_name);
    config->load_order_group = place(&end, (char *)(config + 1), "");
    return 1;
}

int QueryServiceConfig2W(SERVICE *service, int level, SERVICE_DESCRIPTION *info, int size, int *needed)
{
    char description[4096];
    char *end = (char *)info + size;
    int found = read_setting(service, "Description", description, sizeof description);
    *needed = (int)(sizeof *info + strlen(description) + 1);
    if (size < *needed) {
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    info->description = found ? place(&end, (char *)(info + 1), description) : NULL;
    return 1;
}

int ChangeServiceConfig(SERVICE *service, int type, int start_type, int error_control, const char *binary_path,
                        const char *load_order_group, int *tag_id, const char **dependencies,
                        const char *start_name, const char *password, const char *display_name)
{
    write_setting(service, "ImagePath", binary_path);
    write_setting(service, "ObjectName", start_name);
    write_setting(service, "DisplayName", display_name);
    return 1;
}

int ChangeServiceConfig2W(SERVICE *service, int level, SERVICE_DESCRIPTION *info)
{
    write_setting(service, "Description", info->description ? info->description : "");
    return 1;
}

int EnumServicesStatus(void *manager_handle, int type, int state, ENUM_SERVICE_STATUS *services, int size,
                       int *needed, int *returned, int *resume)
{
    char path[1024], display_name[256];
    char *end = (char *)services + size;
    DIR *dir;
    struct dirent *entry;
    int fits = 1;
    *needed = 0;
    *returned = 0;
    path_of(path, sizeof path, NULL, NULL);
    if ((dir = opendir(path)) == NULL)
        return 1;
    while ((entry = readdir(dir)) != NULL) {
        SERVICE service;
        if (entry->d_name[0] == '.' || strlen(entry->d_name) >= sizeof service.name)
            continue;
        strcpy(service.name, entry->d_name);
        read_setting(&service, "DisplayName", display_name, sizeof display_name);
        *needed += (int)(sizeof *services + strlen(service.name) + strlen(display_name) + 2);
        if (fits && (char *)(services + *returned + 1) <= end) {
            ENUM_SERVICE_STATUS *item = services + *returned;
            char *floor = (char *)(item + 1);
            item->name = place(&end, floor, service.name);
            item->display_name = item->name ? place(&end, floor, display_name) : NULL;
            fits = item->display_name != NULL;
            if (fits) {
                status_of(&service, &item->status);
                (*returned)++;
            }
        } else {
            fits = 0;
        }
    }
    closedir(dir);
    if (!fits)
        errno = ERROR_MORE_DATA;
    return fits;
}

int QueryServiceStatus(SERVICE *service, SERVICE_STATUS *status)
{
    status_of(service, status);
    return 1;
}

/* Runs the service's program under mono-service, in the background, from the program's folder. */
int StartService(SERVICE *service, int argc, const char **argv)
{
    char image[1024], folder[1024], lock[1100], lock_arg[1104], folder_arg[1030];
    pid_t child;
    if (running(service)) {
        errno = ERROR_SERVICE_ALREADY_RUNNING;
        return 0;
    }
    read_setting(service, "ImagePath", image, sizeof image);
    strcpy(folder, image);
    if (strrchr(folder, '/'))
        *strrchr(folder, '/') = 0;
    path_of(lock, sizeof lock, service->name, "lock");
    unlink(lock); /* left by a service that ended without stopping */
    snprintf(lock_arg, sizeof lock_arg, "-l:%s", lock);
    snprintf(folder_arg, sizeof folder_arg, "-d:%s", folder);
    if ((child = fork()) == 0) {
        int null = open("/dev/null", O_RDWR);
        setsid();
        dup2(null, 0);
        dup2(null, 1);
        dup2(null, 2);
        if (fork() == 0)
            execlp("mono", "mono", MONO_SERVICE, lock_arg, folder_arg, image, (char *)NULL);
        _exit(0);
    }
    waitpid(child, NULL, 0);
    return 1;
}

/* Only the stop control is asked for. */
int ControlService(SERVICE *service, int control, SERVICE_STATUS *status)
{
    pid_t p = running(service);
    status_of(service, status);
    if (p == 0) {
        errno = ERROR_SERVICE_NOT_ACTIVE;
        return 0;
    }
    kill(p, SIGTERM);
    status->state = SERVICE_STOP_PENDING;
    return 1;
}
