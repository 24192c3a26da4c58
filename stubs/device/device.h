/* Stand-in for the phone: the parts of its system libraries that the programs call. Each call
 * writes what the phone would do as one tab-separated line to the file named by DEVICE_LOG
 * (default device.log in the working directory). Built by stubs/device/device.targets. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* Appends the UTF-16 text at s (count code units, or up to a zero unit when count < 0) as UTF-8. */
static void put_utf16(FILE *f, const uint16_t *s, long count)
{
    for (long i = 0; s && (count < 0 ? s[i] != 0 : i < count); i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && (count < 0 || i + 1 < count) && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) fputc((int)c, f);
        else if (c < 0x800) fprintf(f, "%c%c", 0xC0 | (c >> 6), 0x80 | (c & 0x3F));
        else if (c < 0x10000) fprintf(f, "%c%c%c", 0xE0 | (c >> 12), 0x80 | ((c >> 6) & 0x3F), 0x80 | (c & 0x3F));
        else fprintf(f, "%c%c%c%c", 0xF0 | (c >> 18), 0x80 | ((c >> 12) & 0x3F), 0x80 | ((c >> 6) & 0x3F), 0x80 | (c & 0x3F));
    }
}

static FILE *open_log(void)
{
    const char *path = getenv("DEVICE_LOG");
    return fopen(path && *path ? path : "device.log", "a");
}
