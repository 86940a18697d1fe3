/* Stand-in for the Windows user32 DLL, built as libuser32.so for Mono's DllImport.
 * Only GetSystemMetrics, which the launcher asks for SM_SERVERR2 (89): that index answers
 * the setting WINDOWS_SERVERR2 (unset: 0); every other index answers 0. */
#include <stdint.h>
#include <stdlib.h>

#define SM_SERVERR2 89

int32_t GetSystemMetrics(int32_t index)
{
    const char *value = getenv("WINDOWS_SERVERR2");
    return index == SM_SERVERR2 && value ? (int32_t)strtol(value, NULL, 0) : 0;
}
