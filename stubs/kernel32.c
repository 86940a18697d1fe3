/* Stand-in for the Windows kernel32 DLL, built as libkernel32.so for Mono's DllImport.
 * Only what the launcher reaches on this platform: GetVersionEx and GetLastError.
 * It reports the Windows that these settings describe, read at each call:
 *   WINDOWS_VERSION       major.minor.build, e.g. 6.0.6000
 *   WINDOWS_PRODUCT_TYPE  1 workstation, 2 domain controller, 3 server (unset: 1)
 *   WINDOWS_SUITE_MASK    the suite bits, decimal or 0x hex (unset: 0) */
#include <ctype.h>
#include <stddef.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_INVALID_DATA 13
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_ENVVAR_NOT_FOUND 203
#define VER_PLATFORM_WIN32_NT 2

typedef struct {
    uint32_t dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    char szCSDVersion[128];
    /* OSVERSIONINFOEX only */
    uint16_t wServicePackMajor, wServicePackMinor, wSuiteMask;
    uint8_t wProductType, wReserved;
} OSVERSIONINFOEX;

#define OSVERSIONINFO_SIZE offsetof(OSVERSIONINFOEX, wServicePackMajor)

static __thread int32_t last_error;

int32_t GetLastError(void) { return last_error; }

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

int32_t GetVersionEx(OSVERSIONINFOEX *info)
{
    uint32_t size = info->dwOSVersionInfoSize;
    const char *version = getenv("WINDOWS_VERSION");
    unsigned long v[3];

    if (size != OSVERSIONINFO_SIZE && size != sizeof(OSVERSIONINFOEX)) {
        last_error = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    if (!version) {
        last_error = ERROR_ENVVAR_NOT_FOUND;
        return 0;
    }
    if (!parse_version(version, v)) {
        last_error = ERROR_INVALID_DATA;
        return 0;
    }
    memset(info, 0, size);
    info->dwOSVersionInfoSize = size;
    info->dwMajorVersion = v[0];
    info->dwMinorVersion = v[1];
    info->dwBuildNumber = v[2];
    info->dwPlatformId = VER_PLATFORM_WIN32_NT;
    if (size == sizeof(OSVERSIONINFOEX)) {
        info->wSuiteMask = setting("WINDOWS_SUITE_MASK", 0);
        info->wProductType = setting("WINDOWS_PRODUCT_TYPE", 1);
    }
    return 1;
}
