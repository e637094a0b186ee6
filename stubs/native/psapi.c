/*
 * Stands in for psapi.dll: GetProcessMemoryInfo (049's LowMemoryChecker) for this process, from
 * /proc/self/status. The counters have the 32-bit size of the callers' declaration (values of 4 GB
 * and more are cut to the largest); the working set is the resident memory, the page file usage the
 * private data (VmData); Linux keeps no peak of the latter, so its peak is the current value.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>

typedef struct {
    unsigned int cb, PageFaultCount, PeakWorkingSetSize, WorkingSetSize;
    unsigned int QuotaPeakPagedPoolUsage, QuotaPagedPoolUsage, QuotaPeakNonPagedPoolUsage, QuotaNonPagedPoolUsage;
    unsigned int PagefileUsage, PeakPagefileUsage;
} PROCESS_MEMORY_COUNTERS;

#include "procfs.h"

/* A value of /proc/self/status in bytes, cut to the largest 32-bit number. */
static unsigned int counter(const char *name)
{
    unsigned long long n = proc_value("/proc/self/status", name);
    return n > 0xFFFFFFFFULL ? 0xFFFFFFFFU : (unsigned int)n;
}

/* Only this process (the pseudo handle -1) is known. */
int GetProcessMemoryInfo(intptr_t process, PROCESS_MEMORY_COUNTERS *counters, unsigned int cb)
{
    if ((int)process != -1 || cb < sizeof *counters)
        return 0;
    memset(counters, 0, sizeof *counters);
    counters->cb = sizeof *counters;
    counters->PeakWorkingSetSize = counter("VmHWM");
    counters->WorkingSetSize = counter("VmRSS");
    counters->PagefileUsage = counters->PeakPagefileUsage = counter("VmData");
    return 1;
}
