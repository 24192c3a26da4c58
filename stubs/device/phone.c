/* Stand-in for the phone's phone.dll (see device.h). */
#include "device.h"

typedef struct {
    int32_t cbSize;
    int32_t dwFlags;
    const uint16_t *pszDestAddress;
    const uint16_t *pszAppName;
    const uint16_t *pszCalledParty;
    const uint16_t *pszComment;
} PHONEMAKECALLINFO;

intptr_t PhoneMakeCall(PHONEMAKECALLINFO *info)
{
    FILE *f = open_log();
    if (!f) return -1;
    fputs("CALL\t", f);
    put_utf16(f, info->pszDestAddress, -1);
    fprintf(f, "\t%d\n", info->dwFlags);
    fclose(f);
    return 0;
}
