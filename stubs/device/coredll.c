/* Stand-in for the phone's coredll.dll (see device.h): user notifications, logged as a RUN line
 * for a timed start of an application, or a DIALOG line for a notification dialog. */
#include "device.h"

#define PUN_DIALOG 4

typedef struct {
    uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

typedef struct {
    int32_t dwSize, dwType, dwEvent;
    const uint16_t *lpszApplication, *lpszArguments;
    SYSTEMTIME stStartTime, stEndTime;
} CE_NOTIFICATION_TRIGGER;

typedef struct {
    int32_t ActionFlags;
    const uint16_t *pwszDialogTitle, *pwszDialogText, *pwszSound;
    int32_t nMaxSound, dwReserved;
} CE_USER_NOTIFICATION;

intptr_t CeSetUserNotificationEx(intptr_t notification, const CE_NOTIFICATION_TRIGGER *trigger,
                                 const CE_USER_NOTIFICATION *user)
{
    int dialog = user && (user->ActionFlags & PUN_DIALOG);
    if (!trigger || (!dialog && !trigger->lpszApplication)) return 0;
    FILE *f = open_log();
    if (!f) return 0;
    const SYSTEMTIME *t = &trigger->stStartTime;
    fprintf(f, "%s\t%04u-%02u-%02u %02u:%02u:%02u\t", dialog ? "DIALOG" : "RUN",
            t->wYear, t->wMonth, t->wDay, t->wHour, t->wMinute, t->wSecond);
    put_utf16(f, dialog ? user->pwszDialogTitle : trigger->lpszApplication, -1);
    fputc('\t', f);
    put_utf16(f, dialog ? user->pwszDialogText : trigger->lpszArguments, -1);
    fputc('\n', f);
    fclose(f);
    return 1;
}
