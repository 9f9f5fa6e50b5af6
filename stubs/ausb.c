/* Stand-in for the USB driver ausb.dll and the devices behind it, which are not to be had here; written
 * from the calls in src/MyUsb.vb and src/ausb.vb, with only the entry points that the download-mode
 * jobs reach. Status codes are those of src/AUSBgloval.vb.
 * The devices connected are the target numbers (0-15) listed, comma-separated, in the environment
 * setting AUSB_DEVICES, read at each ausb_dlstart. A device keeps its download state while the process
 * lives. Buffer addresses come from VB_GetAddress as the low half of a 64-bit address: the high half
 * is the one the kernel32 stand-in's MulDiv kept (see kernel32.c). */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

enum { AUSB_OK = 0, AUSB_INITNG = 1, AUSB_NOTREADY = 2, AUSB_NOTARG = 3, AUSB_INVALIDHNDL = 6, AUSB_STALL = 10 };
enum { DEVICES = 16 };

extern uint32_t kernel32_address_high;

static int session;             /* ausb_dlstart succeeded and ausb_dlend has not been called since */
static int connected[DEVICES];  /* from AUSB_DEVICES */
static int opened[DEVICES];     /* handle h stands for device h - 1 */
static int started[DEVICES];    /* the device was told to start its download */
static int checked[DEVICES];    /* a check has been answered since that start */

static void *address(uint32_t low)
{
    return (void *)(uintptr_t)((uint64_t)kernel32_address_high << 32 | low);
}

static int known(int handle)
{
    return session && handle >= 1 && handle <= DEVICES && opened[handle - 1];
}

/* Modes 0-3 start a download session (3 only resets it here); mode 4 is not for applications. */
int ausb_dlstart(int mode)
{
    const char *list = getenv("AUSB_DEVICES");
    char *end;
    int any = 0;

    session = 0;
    memset(opened, 0, sizeof opened);
    memset(connected, 0, sizeof connected);
    for (const char *p = list; p && *p; p = *end ? end + 1 : end) {
        long no = strtol(p, &end, 10);

        if (end != p && no >= 0 && no < DEVICES)
            connected[no] = any = 1;
    }
    if (!any || mode < 0 || mode > 3)
        return AUSB_INITNG;
    session = 1;
    return AUSB_OK;
}

int ausb_dlopen(int *handle, int no)
{
    if (!session)
        return AUSB_NOTREADY;
    if (no < 0 || no >= DEVICES || !connected[no])
        return AUSB_NOTARG;
    opened[no] = 1;
    *handle = no + 1;
    return AUSB_OK;
}

int ausb_dlclose(int handle)
{
    if (!known(handle))
        return AUSB_INVALIDHNDL;
    opened[handle - 1] = 0;
    return AUSB_OK;
}

int ausb_dlend(void)
{
    session = 0;
    memset(opened, 0, sizeof opened);
    return AUSB_OK;
}

/* A control transfer: an 8-byte setup packet (bmRequestType, bRequest, then wValue, wIndex and wLength,
 * low byte first), answered with count reply bytes. */
int ausb_cntwrt(int handle, uint32_t setup_address, int count, uint32_t reply_address)
{
    const uint8_t *setup = address(setup_address);
    uint8_t *reply = address(reply_address);
    int no = handle - 1;
    uint8_t answer;

    if (!known(handle))
        return AUSB_INVALIDHNDL;
    switch (setup[0] << 8 | setup[1]) {
    case 0xC1F0: /* start download */
        started[no] = 1;
        checked[no] = 0;
        answer = 0;
        break;
    case 0xC1F1: /* check download: busy at the first check after a start, done after that */
        if (!started[no])
            return AUSB_STALL;
        answer = !checked[no];
        checked[no] = 1;
        break;
    default:
        return AUSB_STALL;
    }
    memset(reply, 0, count);
    reply[0] = answer;
    return AUSB_OK;
}
