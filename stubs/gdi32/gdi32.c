/* Stand-in for the display's gamma ramp: gdi32's GetDeviceGammaRamp and SetDeviceGammaRamp, for
   machines without a Windows display driver. One 768-entry WORD ramp (red, then green, then blue)
   is kept in memory, starting as the identity ramp. Each ramp set is printed to standard error,
   as the screen would show it. */
#include <stdio.h>
#include <string.h>

static unsigned short ramp[768];
static int rampReady = 0;

static void ramp_init(void)
{
    int i;
    if (rampReady) return;
    for (i = 0; i < 768; i++) ramp[i] = (unsigned short)((i % 256) * 257);
    rampReady = 1;
}

int GetDeviceGammaRamp(void *hdc, void *lpRamp)
{
    ramp_init();
    memcpy(lpRamp, ramp, sizeof ramp);
    return 1;
}

int SetDeviceGammaRamp(void *hdc, void *lpRamp)
{
    memcpy(ramp, lpRamp, sizeof ramp);
    rampReady = 1;
    fprintf(stderr, "gamma ramp set: last red %u, green %u, blue %u\n", ramp[255], ramp[511], ramp[767]);
    return 1;
}
