/*
 * Stand-in for user32.dll's SendMessageTimeout, the one call in Native.vb, built off Windows into
 * libuser32.so beside UsbProtect.exe so that Mono finds it for "user32.dll". There are no windows
 * to broadcast to: it prints the call to standard error, sets the result to 0 and succeeds.
 */
#include <stdint.h>
#include <stdio.h>

intptr_t SendMessageTimeout(intptr_t hWnd, int Msg, intptr_t wParam, const char *lParam,
                            int fuFlags, int uTimeout, intptr_t *lpdwResult)
{
    fprintf(stderr, "user32 stand-in: SendMessageTimeout(hWnd=0x%lx, Msg=0x%x, lParam=\"%s\")\n",
            (long)hWnd, Msg, lParam ? lParam : "");
    *lpdwResult = 0;
    return 1;
}
