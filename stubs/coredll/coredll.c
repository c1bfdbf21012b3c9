/* Stand-in for the Windows CE OS calls (coredll) that Tpwr makes, for Mono on Linux.
   Keys and the pointer are read from the X display; the rest has no device behind it. */
#include <stdio.h>
#include <stdint.h>
#include <time.h>
#include <X11/Xlib.h>
#include <X11/keysym.h>

static Display *display;

/* While the key is down, the device's 16-bit state has its high bit set (0x8000, sign-extended
   as a SHORT returns), else 0. Virtual key 1 is pointer button 1; 112-135 are F1-F24. */
#define DOWN ((short)0x8000)
int GetAsyncKeyState(int vKey)
{
    Window root, child;
    int rootX, rootY, x, y;
    unsigned int mask;
    char keys[32];
    KeyCode code;

    if (!display && !(display = XOpenDisplay(NULL)))
        return 0;
    if (vKey == 1) {
        XQueryPointer(display, DefaultRootWindow(display), &root, &child, &rootX, &rootY, &x, &y, &mask);
        return (mask & Button1Mask) ? DOWN : 0;
    }
    if (vKey < 112 || vKey > 135)
        return 0;
    code = XKeysymToKeycode(display, XK_F1 + (vKey - 112));
    XQueryKeymap(display, keys);
    return (code && (keys[code / 8] & (1 << (code % 8)))) ? DOWN : 0;
}

/* There is no window manager to hold the capture. */
intptr_t GetCapture(void)
{
    return 0;
}

static struct { intptr_t window; int index; int value; } longs[64];
static int longCount;

/* The slot of a window's value at an index, or longCount when it has none. */
static int slot(intptr_t window, int index)
{
    int i;

    for (i = 0; i < longCount; i++)
        if (longs[i].window == window && longs[i].index == index)
            break;
    return i;
}

int GetWindowLong(intptr_t window, int index)
{
    int i = slot(window, index);

    return i < longCount ? longs[i].value : 0;
}

int SetWindowLong(intptr_t window, int index, int value)
{
    int i = slot(window, index), previous = i < longCount ? longs[i].value : 0;

    if (i == 64)
        return previous;
    if (i == longCount)
        longCount++;
    longs[i].window = window;
    longs[i].index = index;
    longs[i].value = value;
    printf("coredll stand-in: SetWindowLong %ld %d 0x%X\n", (long)window, index, (unsigned)value);
    fflush(stdout);
    return previous;
}

int KernelIoControl(int code, void *in, int inSize, void *out, int outSize, int *returned)
{
    printf("coredll stand-in: KernelIoControl 0x%X\n", (unsigned)code);
    fflush(stdout);
    return 1;
}

/* Milliseconds on battery are this machine's uptime. */
int BatteryGetLifeTimeInfo(void *systemTime, int32_t *usage, int32_t *previousUsage)
{
    struct timespec now;

    clock_gettime(CLOCK_BOOTTIME, &now);
    *usage = (int32_t)(now.tv_sec * 1000 + now.tv_nsec / 1000000);
    *previousUsage = 0;
    return 1;
}
