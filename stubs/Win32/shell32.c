/*
 * Stand-in for the shell32.dll entry points that the 3D object converter's file browser reaches
 * (its ShellIcons and PrilaZo's IconUtils through Shell32Api), built as libshell32.so (Mono finds
 * it for "shell32.dll"). No icon resources are read and no icon has a picture: an icon here is
 * what Mono's System.Drawing takes for an icon handle, a libgdiplus bitmap, blank (transparent),
 * 16 x 16 small and 32 x 32 large; the caller frees it with DestroyIcon (stubs/Win32/User32.c).
 * ExtractIconEx knows the icons of the shell library itself (a file named shell32.dll, in any
 * folder): SHELLICONS of them, the highest index the program asks for included; other files have
 * none. SHGetFileInfo gives a file's display name (the last part of its path), its type name
 * ("File folder" for a folder, else the extension in capitals and " File", else "File") and, when
 * asked for one, an icon of the asked size. With SHGFI_USEFILEATTRIBUTES the path need not exist
 * (the given attributes tell a folder; no path is an empty name); without it a path that does not
 * exist gives 0.
 */
#include <dlfcn.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <stdint.h>
#include <sys/stat.h>

#define SHELLICONS 64

#define SHGFI_SMALLICON 0x1
#define SHGFI_USEFILEATTRIBUTES 0x10
#define SHGFI_ICON 0x100
#define SHGFI_DISPLAYNAME 0x200
#define SHGFI_TYPENAME 0x400
#define FILE_ATTRIBUTE_DIRECTORY 0x10

#define PixelFormat32bppARGB 0x26200A

/* SHFILEINFO as the program's Shell32Api declares it (CharSet.Auto: single-byte text under Mono). */
typedef struct {
    void *hIcon;
    int iIcon;
    unsigned int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

/* A blank icon of the given size: a new transparent libgdiplus bitmap (NULL when gdiplus is missing). */
static void *BlankIcon(int size)
{
    static int (*create)(int, int, int, int, void *, void **);
    void *bitmap = NULL;
    if (!create) {
        void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
        if (!gdiplus) gdiplus = dlopen("libgdiplus.so", RTLD_LAZY);
        if (!gdiplus) return NULL;
        create = (int (*)(int, int, int, int, void *, void **))dlsym(gdiplus, "GdipCreateBitmapFromScan0");
        if (!create) return NULL;
    }
    if (create(size, size, 0, PixelFormat32bppARGB, NULL, &bitmap) != 0) return NULL;
    return bitmap;
}

static const char *LastPart(const char *path)
{
    const char *slash = strrchr(path, '/'), *backslash = strrchr(path, '\\');
    if (backslash > slash) slash = backslash;
    return slash ? slash + 1 : path;
}

unsigned int ExtractIconEx(const char *lpszFile, int nIconIndex, void **phiconLarge, void **phiconSmall,
                           unsigned int nIcons)
{
    unsigned int count, i, done = 0;
    if (!lpszFile) return 0;
    count = strcasecmp(LastPart(lpszFile), "shell32.dll") == 0 ? SHELLICONS : 0;
    if (nIconIndex == -1 && !phiconLarge && !phiconSmall) return count;
    if (nIconIndex < 0) return 0;
    for (i = 0; i < nIcons && (unsigned int)nIconIndex + i < count; i++) {
        if (phiconLarge && !(phiconLarge[i] = BlankIcon(32))) break;
        if (phiconSmall && !(phiconSmall[i] = BlankIcon(16))) break;
        done++;
    }
    return done;
}

uintptr_t SHGetFileInfo(const char *pszPath, unsigned int dwFileAttributes, SHFILEINFO *psfi,
                        unsigned int cbFileInfo, unsigned int uFlags)
{
    struct stat st;
    const char *name, *dot;
    int folder, i;
    if (!psfi || cbFileInfo < sizeof *psfi) return 0;
    if (!pszPath) pszPath = "";
    if (uFlags & SHGFI_USEFILEATTRIBUTES)
        folder = (dwFileAttributes & FILE_ATTRIBUTE_DIRECTORY) != 0;
    else if (stat(pszPath, &st) == 0)
        folder = S_ISDIR(st.st_mode);
    else
        return 0;
    name = LastPart(pszPath);
    if (uFlags & SHGFI_ICON) {
        psfi->hIcon = BlankIcon((uFlags & SHGFI_SMALLICON) ? 16 : 32);
        psfi->iIcon = 0;
        if (!psfi->hIcon) return 0;
    }
    if (uFlags & SHGFI_DISPLAYNAME) {
        strncpy(psfi->szDisplayName, name, sizeof psfi->szDisplayName - 1);
        psfi->szDisplayName[sizeof psfi->szDisplayName - 1] = '\0';
    }
    if (uFlags & SHGFI_TYPENAME) {
        dot = strrchr(name, '.');
        if (folder)
            strcpy(psfi->szTypeName, "File folder");
        else if (!dot || !dot[1] || strlen(dot + 1) > sizeof psfi->szTypeName - 6)
            strcpy(psfi->szTypeName, "File");
        else {
            for (i = 0; dot[1 + i]; i++) psfi->szTypeName[i] = (char)toupper((unsigned char)dot[1 + i]);
            strcpy(psfi->szTypeName + i, " File");
        }
    }
    return 1;
}
