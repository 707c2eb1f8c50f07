/*
 * Stand-in for the kernel32.dll entry points that the evrilix.ListLabel14 wrapper reaches when it
 * creates its core (LlCore.PreloadLibraries), built as libkernel32.so (Mono finds it for
 * "kernel32.dll"). SetErrorMode keeps the process error mode; LoadLibrary loads a library with
 * dlopen (the name as given, else lib<name>.so) and hands out a small module number, 0 when the
 * library is not found; FreeLibrary releases it again.
 */
#include <dlfcn.h>
#include <stdio.h>
#include <string.h>

#define MAXMODULES 64
static void *modules[MAXMODULES];
static unsigned int errormode;

unsigned int SetErrorMode(unsigned int uMode)
{
    unsigned int old = errormode;
    errormode = uMode;
    return old;
}

int LoadLibrary(const char *lpFileName)
{
    char name[512];
    const char *base, *dot;
    void *h;
    int i;
    if (!lpFileName || !*lpFileName) return 0;
    h = dlopen(lpFileName, RTLD_NOW);
    if (!h) {
        base = strrchr(lpFileName, '/');
        base = base ? base + 1 : lpFileName;
        dot = strrchr(base, '.');
        snprintf(name, sizeof name, "lib%.*s.so", dot ? (int)(dot - base) : (int)strlen(base), base);
        h = dlopen(name, RTLD_NOW);
    }
    if (!h) return 0;
    for (i = 0; i < MAXMODULES; i++)
        if (!modules[i]) { modules[i] = h; return i + 1; }
    dlclose(h);
    return 0;
}

void FreeLibrary(int handle)
{
    if (handle > 0 && handle <= MAXMODULES && modules[handle - 1]) {
        dlclose(modules[handle - 1]);
        modules[handle - 1] = NULL;
    }
}
