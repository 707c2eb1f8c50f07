/*
 * Stand-in for the user32.dll entry points that the program reaches on its start, built as
 * libUser32.so (Mono finds it for "User32.dll"). RegisterWindowMessage hands out the message
 * numbers of named window messages: the same name (compared without regard to case, like
 * Windows) gets the same number, in the range 0xC000..0xFFFF that Windows uses for them; 0 when
 * the name is empty or the range is used up. The names live as long as the process.
 * SetFocus/GetFocus keep the window that last asked for the keyboard focus (the windows
 * themselves are Mono's, which keeps its own focus). SendMessage answers the messages that
 * the program sends to its list views' native windows: LVM_SETEXTENDEDLISTVIEWSTYLE keeps the
 * extended style of each window (the bits of the mask in wParam, all bits when it is 0) and
 * hands back the previous one, LVM_GETEXTENDEDLISTVIEWSTYLE hands it out; every other
 * message finds no native window procedure here and gives 0. GetDC hands out a device context
 * of a window (of the screen for 0), ReleaseDC gives it back (1 when it was handed out for
 * that window, else 0).
 * GetActiveWindow answers that the thread has no active Win32 window.
 * Icons are what Mono's System.Drawing takes for icon and bitmap handles, libgdiplus bitmaps (as
 * the shell32.dll stand-in hands them out): GetIconInfo gives a copy of an icon's image as its
 * colour bitmap and a blank bitmap of its size as its mask (hot spot in the middle), DestroyIcon
 * frees an icon or such a bitmap.
 * MessageBeep plays no sound (there is no speaker to reach) and answers success.
 */
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <dlfcn.h>

#define FIRSTMESSAGE 0xC000
#define LASTMESSAGE 0xFFFF

static char *names[LASTMESSAGE - FIRSTMESSAGE + 1];
static int count;

int RegisterWindowMessage(const char *lpString)
{
    int i;
    if (lpString == NULL || *lpString == '\0')
        return 0;
    for (i = 0; i < count; i++)
        if (strcasecmp(names[i], lpString) == 0)
            return FIRSTMESSAGE + i;
    if (count > LASTMESSAGE - FIRSTMESSAGE)
        return 0;
    names[count] = strdup(lpString);
    if (names[count] == NULL)
        return 0;
    return FIRSTMESSAGE + count++;
}

int RegisterWindowMessageA(const char *lpString)
{
    return RegisterWindowMessage(lpString);
}

static void *focus;

void *SetFocus(void *hWnd)
{
    void *previous = focus;
    focus = hWnd;
    return previous;
}

void *GetFocus(void)
{
    return focus;
}

#define LVM_SETEXTENDEDLISTVIEWSTYLE 0x1036
#define LVM_GETEXTENDEDLISTVIEWSTYLE 0x1037
#define MAXWINDOWS 1024

static struct { void *hwnd; long style; } liststyles[MAXWINDOWS];
static int liststylecount;

static long *ListStyleOf(void *hWnd, int create)
{
    int i;
    for (i = 0; i < liststylecount; i++)
        if (liststyles[i].hwnd == hWnd)
            return &liststyles[i].style;
    if (!create || liststylecount == MAXWINDOWS)
        return NULL;
    liststyles[liststylecount].hwnd = hWnd;
    liststyles[liststylecount].style = 0;
    return &liststyles[liststylecount++].style;
}

long SendMessage(void *hWnd, unsigned int Msg, long wParam, long lParam)
{
    long *style, previous;
    switch (Msg) {
    case LVM_GETEXTENDEDLISTVIEWSTYLE:
        style = ListStyleOf(hWnd, 0);
        return style ? *style : 0;
    case LVM_SETEXTENDEDLISTVIEWSTYLE:
        style = ListStyleOf(hWnd, 1);
        if (!style) return 0;
        previous = *style;
        if (wParam == 0) wParam = -1;
        *style = (previous & ~wParam) | (lParam & wParam);
        return previous;
    default:
        return 0;
    }
}

typedef struct { void *hwnd; } DeviceContext;

void *GetDC(void *hWnd)
{
    DeviceContext *dc = malloc(sizeof *dc);
    if (dc) dc->hwnd = hWnd;
    return dc;
}

int ReleaseDC(void *hWnd, void *hDC)
{
    DeviceContext *dc = hDC;
    if (!dc || dc->hwnd != hWnd) return 0;
    free(dc);
    return 1;
}

/* The calling thread's active window: the program's forms are Mono's, not Win32 windows, so there
   is none (NULL), which callers take as "no owner window". */
void *GetActiveWindow(void)
{
    return NULL;
}

/* The program beeps as acoustic feedback only (e.g. a zoom past its limit): nothing to play here. */
int MessageBeep(unsigned int uType)
{
    (void)uType;
    return 1;
}

/* ICONINFO as User32Api declares it. */
typedef struct {
    int fIcon;
    int xHotspot, yHotspot;
    void *hbmMask, *hbmColor;
} ICONINFO;

static void *Gdiplus(const char *name)
{
    static void *gdiplus;
    if (!gdiplus) gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (!gdiplus) gdiplus = dlopen("libgdiplus.so", RTLD_LAZY);
    return gdiplus ? dlsym(gdiplus, name) : NULL;
}

int DestroyIcon(void *hIcon);

int GetIconInfo(void *hIcon, ICONINFO *piconinfo)
{
    int (*clone)(void *, void **) = (int (*)(void *, void **))Gdiplus("GdipCloneImage");
    int (*width)(void *, unsigned int *) = (int (*)(void *, unsigned int *))Gdiplus("GdipGetImageWidth");
    int (*height)(void *, unsigned int *) = (int (*)(void *, unsigned int *))Gdiplus("GdipGetImageHeight");
    int (*create)(int, int, int, int, void *, void **) =
        (int (*)(int, int, int, int, void *, void **))Gdiplus("GdipCreateBitmapFromScan0");
    unsigned int w, h;
    void *color = NULL, *mask = NULL;
    if (!hIcon || !piconinfo || !clone || !width || !height || !create) return 0;
    if (width(hIcon, &w) != 0 || height(hIcon, &h) != 0) return 0;
    if (clone(hIcon, &color) != 0) return 0;
    if (create((int)w, (int)h, 0, 0x26200A, NULL, &mask) != 0) {
        DestroyIcon(color);
        return 0;
    }
    piconinfo->fIcon = 1;
    piconinfo->xHotspot = (int)w / 2;
    piconinfo->yHotspot = (int)h / 2;
    piconinfo->hbmMask = mask;
    piconinfo->hbmColor = color;
    return 1;
}

int DestroyIcon(void *hIcon)
{
    int (*dispose)(void *) = (int (*)(void *))Gdiplus("GdipDisposeImage");
    if (!hIcon || !dispose) return 0;
    return dispose(hIcon) == 0;
}
