/*
 * Stand-in for kernel32's GlobalMemoryStatusEx, which is not to be had off Windows.
 * The build compiles it to libkernel32.so beside LanteRio.exe, where Mono finds it for
 * "kernel32". Figures come from /proc/meminfo (LANTERIO_MEMINFO names another file in
 * that format): physical memory from MemTotal and MemAvailable, the page file as physical
 * memory plus swap. The virtual address-space counters are not read by the program and
 * stay 0.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    uint32_t dwLength;
    uint32_t dwMemoryLoad;
    uint64_t ullTotalPhys;
    uint64_t ullAvailPhys;
    uint64_t ullTotalPageFile;
    uint64_t ullAvailPageFile;
    uint64_t ullTotalVirtual;
    uint64_t ullAvailVirtual;
    uint64_t ullAvailExtendedVirtual;
} MEMORYSTATUSEX;

int GlobalMemoryStatusEx(MEMORYSTATUSEX *status)
{
    const char *path = getenv("LANTERIO_MEMINFO");
    char name[64];
    unsigned long long kb, total = 0, avail = 0, swapTotal = 0, swapFree = 0;
    FILE *file = fopen(path ? path : "/proc/meminfo", "r");

    if (!file)
        return 0;
    while (fscanf(file, "%63s %llu%*[^\n]", name, &kb) == 2) {
        if (!strcmp(name, "MemTotal:"))
            total = kb * 1024;
        else if (!strcmp(name, "MemAvailable:"))
            avail = kb * 1024;
        else if (!strcmp(name, "SwapTotal:"))
            swapTotal = kb * 1024;
        else if (!strcmp(name, "SwapFree:"))
            swapFree = kb * 1024;
    }
    fclose(file);

    status->dwMemoryLoad = total ? (uint32_t)((total - avail) * 100 / total) : 0;
    status->ullTotalPhys = total;
    status->ullAvailPhys = avail;
    status->ullTotalPageFile = total + swapTotal;
    status->ullAvailPageFile = avail + swapFree;
    status->ullTotalVirtual = 0;
    status->ullAvailVirtual = 0;
    status->ullAvailExtendedVirtual = 0;
    return 1;
}
