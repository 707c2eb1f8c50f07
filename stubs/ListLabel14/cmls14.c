/*
 * Stand-in for cmls14.dll, the storage (preview file) and mail library of List & Label 14,
 * built as libcmls14.so for the evrilix.ListLabel14 wrapper. It holds only the entry points the
 * wrapper imports (ANSI "A" forms take char*). The engine beside it has no printer, so it never
 * writes preview files: opening one that is missing answers "file not found" (-22), any other
 * file cannot be read (-1), creating and printing are refused (-24, -11) and calls on a storage
 * handle answer "bad handle" (-2). Mail jobs open and keep their options, but there is no mail
 * provider to send with (-1); the configuration dialog is not available (-23).
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define ERR_GENERIC -1
#define ERR_BAD_HANDLE -2
#define ERR_NO_PRINTER -11
#define ERR_NOT_FOUND -22
#define ERR_NO_UI -23
#define ERR_CREATE_FILE -24

int LlStgsysStorageOpenA(const char *lpszFilename, const char *pszTempPath, int bReadOnly, int bOneJobTranslation)
{
    FILE *f = lpszFilename ? fopen(lpszFilename, "rb") : NULL;
    if (!f) return ERR_NOT_FOUND;
    fclose(f);
    return ERR_GENERIC;
}
void LlStgsysStorageClose(int hStg) { }
int LlStgsysStorageCreateA(const char *f, const char *t, void *dc, int area, int phys) { return ERR_CREATE_FILE; }
int LlStgsysGetAPIVersion(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysGetFileVersion(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysGetFilenameA(int hStg, int j, int f, char *b, int s) { return ERR_BAD_HANDLE; }
int LlStgsysGetJobCount(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysSetJob(int hStg, int j) { return ERR_BAD_HANDLE; }
int LlStgsysGetPageCount(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysGetJobOptionValue(int hStg, int o) { return ERR_BAD_HANDLE; }
int LlStgsysGetPageOptionValue(int hStg, int p, int o) { return ERR_BAD_HANDLE; }
int LlStgsysGetPageOptionStringA(int hStg, int p, int o, char *b, int s) { return ERR_BAD_HANDLE; }
int LlStgsysSetPageOptionStringA(int hStg, int p, int o, const char *b) { return ERR_BAD_HANDLE; }
int LlStgsysAppend(int hStg, int hOther) { return ERR_BAD_HANDLE; }
int LlStgsysDeleteJob(int hStg, int j) { return ERR_BAD_HANDLE; }
int LlStgsysDeletePage(int hStg, int p) { return ERR_BAD_HANDLE; }
int LlStgsysGetPageMetafile(int hStg, int p) { return ERR_BAD_HANDLE; }
int LlStgsysGetPageMetafile16(int hStg, int p) { return ERR_BAD_HANDLE; }
int LlStgsysDestroyMetafile(int hMF) { return ERR_BAD_HANDLE; }
int LlStgsysDrawPage(int hStg, void *dc, int prn, int ask, int rc, int p, int fit, int r) { return ERR_BAD_HANDLE; }
int LlStgsysGetLastError(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysDeleteFiles(int hStg) { return ERR_BAD_HANDLE; }
int LlStgsysPrintA(int hStg, const char *p1, const char *p2, int s, int e, int c, int f, const char *m, void *w) { return ERR_BAD_HANDLE; }
int LlStgsysStoragePrintA(const char *file, const char *t, const char *p1, const char *p2, int s, int e, int c, int f, const char *m, void *w) { return ERR_NO_PRINTER; }
int LlStgsysConvertA(int hStg, const char *d, const char *f) { return ERR_BAD_HANDLE; }

/* ---- mail ---- */
#define MAXMAIL 16
typedef struct opt { char *name; char *value; struct opt *next; } opt;
static int mailused[MAXMAIL];
static opt *mailoptions[MAXMAIL];
static int debugmode;

static int mailvalid(int h) { return h > 0 && h <= MAXMAIL && mailused[h - 1]; }

int LsMailConfigurationDialogA(void *w, const char *subkey, int flags, int language) { return ERR_NO_UI; }
int LsMailJobOpen(int nLanguage)
{
    int i;
    for (i = 0; i < MAXMAIL; i++) if (!mailused[i]) { mailused[i] = 1; mailoptions[i] = NULL; return i + 1; }
    return ERR_GENERIC;
}
int LsMailJobClose(int h)
{
    opt *o, *n;
    if (!mailvalid(h)) return ERR_BAD_HANDLE;
    for (o = mailoptions[h - 1]; o; o = n) { n = o->next; free(o->name); free(o->value); free(o); }
    mailoptions[h - 1] = NULL; mailused[h - 1] = 0;
    return 0;
}
int LsMailSetOptionStringA(int h, const char *name, const char *value)
{
    opt *o;
    if (!mailvalid(h)) return ERR_BAD_HANDLE;
    if (!name) return ERR_GENERIC;
    for (o = mailoptions[h - 1]; o && strcmp(o->name, name) != 0; o = o->next) ;
    if (!o) { o = calloc(1, sizeof(opt)); o->name = strdup(name); o->next = mailoptions[h - 1]; mailoptions[h - 1] = o; }
    free(o->value); o->value = strdup(value ? value : "");
    return 0;
}
int LsMailSendFile(int h, void *w) { return mailvalid(h) ? ERR_GENERIC : ERR_BAD_HANDLE; }
int LsSetDebug(int nEnable) { debugmode = nEnable; return 0; }
