/* Stand-in for the phone's sms.dll (see device.h). */
#include "device.h"

intptr_t SmsOpen(const void *protocol, int32_t modes, intptr_t *handle, intptr_t event)
{
    *handle = 1;
    return 0;
}

/* The address is a four-byte address type followed by the number as UTF-16; the text is size
 * bytes of UTF-16. */
intptr_t SmsSendMessage(intptr_t handle, int32_t smsc, const uint8_t *address, int32_t validity,
                        const uint16_t *data, int32_t size, const uint8_t *provider, int32_t provider_size,
                        int32_t encoding, int32_t options, int32_t message_id)
{
    FILE *f = open_log();
    if (!f) return -1;
    fputs("SMS\t", f);
    put_utf16(f, (const uint16_t *)(address + 4), -1);
    fputc('\t', f);
    put_utf16(f, data, size / 2);
    fputc('\n', f);
    fclose(f);
    return 0;
}

intptr_t SmsClose(intptr_t handle)
{
    return 0;
}

/* Fills the address block with the SIM's number from SIM_NUMBER: a four-byte address type
 * (international for a number that starts with "+", else unknown), then the number as UTF-16. */
intptr_t SmsGetPhoneNumber(uint8_t *address)
{
    const char *number = getenv("SIM_NUMBER");
    if (!number) number = "";
    int32_t type = number[0] == '+' ? 1 : 0;
    memcpy(address, &type, 4);
    uint16_t *text = (uint16_t *)(address + 4);
    size_t i = 0;
    for (; number[i] && i < 254; i++) text[i] = (unsigned char)number[i];
    text[i] = 0;
    return 0;
}
