/* Stand-in for the two kernel32 functions that USBdownload1 calls; Windows' kernel32 is not to be had
 * here. MulDiv serves ausb.vb's VB_GetAddress, GetTickCount serves comm_mylib.
 * This process is 64-bit, while VB_GetAddress returns a 32-bit Integer: MulDiv returns the low half of
 * the address it is given and keeps the high half in kernel32_address_high, from which the ausb.dll
 * stand-in (ausb.c) rebuilds the whole address. Both buffers of one call lie in the same managed heap,
 * so they share that high half. */
#include <stdint.h>
#include <time.h>

uint32_t kernel32_address_high;

int MulDiv(int64_t number, int numerator, int denominator)
{
    int64_t result = number * numerator / denominator;

    kernel32_address_high = (uint64_t)result >> 32;
    return (int32_t)result;
}

/* Milliseconds from a monotonic clock; wraps as the 32-bit count does. */
uint32_t GetTickCount(void)
{
    struct timespec now;

    clock_gettime(CLOCK_MONOTONIC, &now);
    return (uint32_t)(now.tv_sec * 1000 + now.tv_nsec / 1000000);
}
