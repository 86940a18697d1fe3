/* Stand-in for the Windows kernel32 DLL, built as libkernel32.so for Mono's DllImport.
 * Only what the launcher reaches on this platform: GetVersionEx with an OSVERSIONINFOEX.
 * It reports the Windows that these settings describe, read at each call:
 *   WINDOWS_VERSION       major.minor.build, e.g. 6.0.6000
 *   WINDOWS_PRODUCT_TYPE  1 workstation, 2 domain controller, 3 server (unset: 1)
 *   WINDOWS_SUITE_MASK    the suite bits, decimal or 0x hex (unset: 0) */
#include <ctype.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define VER_PLATFORM_WIN32_NT 2

typedef struct {
    uint32_t dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    char szCSDVersion[128];
    uint16_t wServicePackMajor, wServicePackMinor, wSuiteMask;
    uint8_t wProductType, wReserved;
} OSVERSIONINFOEX;

static long setting(const char *name, long unset)
{
    const char *value = getenv(name);
    return value && *value ? strtol(value, NULL, 0) : unset;
}

/* Reads "major.minor.build" into v; 0 when the text has another form. */
static int parse_version(const char *s, unsigned long v[3])
{
    char *end;
    for (int i = 0; i < 3; i++) {
        if (!isdigit((unsigned char)*s))
            return 0;
        v[i] = strtoul(s, &end, 10);
        s = end;
        if (i < 2 && *s++ != '.')
            return 0;
    }
    return *s == '\0';
}

/* Fails, leaving the structure as it was, for a size other than OSVERSIONINFOEX's or a
 * WINDOWS_VERSION that is unset or not of the form above. */
int32_t GetVersionEx(OSVERSIONINFOEX *info)
{
    const char *version = getenv("WINDOWS_VERSION");
    unsigned long v[3];

    if (info->dwOSVersionInfoSize != sizeof(OSVERSIONINFOEX) || !version || !parse_version(version, v))
        return 0;
    memset(info, 0, sizeof(OSVERSIONINFOEX));
    info->dwOSVersionInfoSize = sizeof(OSVERSIONINFOEX);
    info->dwMajorVersion = v[0];
    info->dwMinorVersion = v[1];
    info->dwBuildNumber = v[2];
    info->dwPlatformId = VER_PLATFORM_WIN32_NT;
    info->wSuiteMask = setting("WINDOWS_SUITE_MASK", 0);
    info->wProductType = setting("WINDOWS_PRODUCT_TYPE", 1);
    return 1;
}
