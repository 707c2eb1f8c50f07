/*
 * Stand-in for the kernel32.dll entry points that the evrilix.ListLabel14 wrapper reaches when it
 * creates its core (LlCore.PreloadLibraries), built as libkernel32.so (Mono finds it for
 * "kernel32.dll"). SetErrorMode keeps the process error mode; LoadLibrary loads a library with
 * dlopen (the name as given, else lib<name>.so) and hands out a small module number, 0 when the
 * library is not found; FreeLibrary releases it again. Critical sections: see below.
 * GetDriveType (the 3D object converter's file browser) tells the kind of a drive root, here a
 * mount point: 1 (no root directory) when the path is no folder; else by the file system that
 * /proc/mounts names for it: network file systems 4 (remote), CD file systems 5 (CD-ROM), memory
 * file systems 6 (RAM disk), any other 3 (fixed).
 */
#include <dlfcn.h>
#include <sys/stat.h>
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

/*
 * Critical sections (InitializeCriticalSection, EnterCriticalSection, LeaveCriticalSection): the
 * caller's CRITICAL_SECTION keeps, in its first field (DebugInfo), a recursive mutex made on
 * initialization, so a thread may enter again what it holds, as on Windows; the other fields
 * tell the holding thread and how often it entered.
 */
#include <pthread.h>
#include <stdlib.h>

typedef struct {
    pthread_mutex_t *mutex;     /* DebugInfo */
    int lockCount;
    int recursionCount;
    unsigned long owningThread;
    void *lockSemaphore;
    unsigned long spinCount;
} CRITICAL_SECTION;

void InitializeCriticalSection(CRITICAL_SECTION *cs)
{
    pthread_mutexattr_t attr;
    if (!cs) return;
    memset(cs, 0, sizeof *cs);
    cs->lockCount = -1;
    cs->mutex = malloc(sizeof *cs->mutex);
    if (!cs->mutex) return;
    pthread_mutexattr_init(&attr);
    pthread_mutexattr_settype(&attr, PTHREAD_MUTEX_RECURSIVE);
    pthread_mutex_init(cs->mutex, &attr);
    pthread_mutexattr_destroy(&attr);
}

void EnterCriticalSection(CRITICAL_SECTION *cs)
{
    if (!cs || !cs->mutex) return;
    pthread_mutex_lock(cs->mutex);
    cs->owningThread = (unsigned long)pthread_self();
    cs->recursionCount++;
    cs->lockCount++;
}

void LeaveCriticalSection(CRITICAL_SECTION *cs)
{
    if (!cs || !cs->mutex || cs->recursionCount <= 0) return;
    cs->lockCount--;
    if (--cs->recursionCount == 0) cs->owningThread = 0;
    pthread_mutex_unlock(cs->mutex);
}

unsigned int GetDriveType(const char *lpRootPathName)
{
    static const char *remote[] = { "nfs", "nfs4", "cifs", "smbfs", "smb3", "sshfs", "fuse.sshfs", "9p", NULL };
    static const char *cdrom[] = { "iso9660", "udf", NULL };
    static const char *ram[] = { "tmpfs", "ramfs", NULL };
    char root[512], dir[512], type[64];
    struct stat st;
    size_t n;
    FILE *mounts;
    unsigned int kind = 3;
    int i;
    if (!lpRootPathName || !*lpRootPathName) return 1;
    strncpy(root, lpRootPathName, sizeof root - 1);
    root[sizeof root - 1] = '\0';
    for (n = strlen(root); n > 1 && (root[n - 1] == '/' || root[n - 1] == '\\'); n--) root[n - 1] = '\0';
    if (stat(root, &st) != 0 || !S_ISDIR(st.st_mode)) return 1;
    mounts = fopen("/proc/mounts", "r");
    if (!mounts) return kind;
    while (fscanf(mounts, "%*s %511s %63s %*[^\n]", dir, type) == 2) {
        if (strcmp(dir, root) != 0) continue;
        kind = 3;
        for (i = 0; remote[i]; i++) if (strcmp(type, remote[i]) == 0) kind = 4;
        for (i = 0; cdrom[i]; i++) if (strcmp(type, cdrom[i]) == 0) kind = 5;
        for (i = 0; ram[i]; i++) if (strcmp(type, ram[i]) == 0) kind = 6;
    }
    fclose(mounts);
    return kind;
}
