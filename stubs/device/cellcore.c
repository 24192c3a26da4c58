/* Stand-in for the phone's cellcore.dll (see device.h): a SIM whose service provider record
 * (address 0x6F46) holds a display-condition byte, then the name from SIM_PROVIDER, padded with
 * 0xFF to the record's 17 bytes. */
#include "device.h"

#define SERVICE_PROVIDER 0x6F46
#define RECORD_SIZE 17
#define E_FAIL ((intptr_t)0x80004005)

typedef struct {
    intptr_t cbSize, dwParams, dwRecordType, dwItemCount, dwSize;
} SIMRECORDINFO;

intptr_t SimInitialize(intptr_t flags, intptr_t callback, intptr_t param, intptr_t *sim)
{
    *sim = 1;
    return 0;
}

intptr_t SimGetRecordInfo(intptr_t sim, intptr_t address, SIMRECORDINFO *info)
{
    if (address != SERVICE_PROVIDER) return E_FAIL;
    info->dwRecordType = 1; /* transparent */
    info->dwItemCount = 1;
    info->dwSize = RECORD_SIZE;
    return 0;
}

intptr_t SimReadRecord(intptr_t sim, intptr_t address, intptr_t type, intptr_t index, uint8_t *data,
                       intptr_t size, intptr_t *read)
{
    if (address != SERVICE_PROVIDER || size < RECORD_SIZE) return E_FAIL;
    const char *name = getenv("SIM_PROVIDER");
    if (!name) name = "";
    data[0] = 0x01;
    memset(data + 1, 0xFF, RECORD_SIZE - 1);
    memcpy(data + 1, name, strnlen(name, RECORD_SIZE - 1));
    *read = RECORD_SIZE;
    return 0;
}

intptr_t SimDeinitialize(intptr_t sim)
{
    return 0;
}
