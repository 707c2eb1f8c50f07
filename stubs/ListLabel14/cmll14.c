/*
 * Stand-in for cmll14.dll, the List & Label 14 report engine, built as libcmll14.so for the
 * evrilix.ListLabel14 wrapper (Mono finds lib<name>.so for "<name>.dll"). It holds only the entry
 * points the wrapper imports (ANSI "A" forms take char*, the two "W" forms UTF-16 strings).
 * It answers as an engine on a machine with no printer and no designer would:
 *  - jobs open and close, options, variables, fields, chart fields, sort orders, table
 *    definitions, project parameters and extension parameters are kept per job;
 *  - projects are held as an object model (DOM) in memory: named sub-objects (made on first
 *    access), ordered child lists and string properties; LlProjectSave writes the DOM to a text
 *    file that LlProjectOpen reads back;
 *  - every print start answers "no printer" (-11), every designer, dialog or preview window
 *    "not available" (-23); expressions are not evaluated (-45).
 * Return codes (the wrapper's LLException maps them): -1 error, -2 bad handle, -11 no printer,
 * -18 parameter, -20 unknown property, -22 file not found, -23 no designer/UI, -24 cannot create
 * file, -44 buffer too small, -45 expression error.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define ERR_GENERIC -1
#define ERR_BAD_HANDLE -2
#define ERR_NO_PRINTER -11
#define ERR_PARAMETER -18
#define ERR_UNKNOWN -20
#define ERR_NOT_FOUND -22
#define ERR_NO_DESIGNER -23
#define ERR_CREATE_FILE -24
#define ERR_BUFFER -44
#define ERR_EXPRESSION -45

#define DOM_CREATE 0x10000000
#define DOM_CREATENEW 0x20000000

typedef int (*ll_callback)(short msg, void *lparam, int userparam);

/* ---- small string helpers ---- */
static char *dupstr(const char *s) { char *d; if (!s) s = ""; d = malloc(strlen(s) + 1); strcpy(d, s); return d; }

/* Copies s into buf: without a buffer the needed size is returned, a short buffer truncates. */
static int copyout(const char *s, char *buf, int size)
{
    int len;
    if (!s) s = "";
    len = (int)strlen(s);
    if (!buf || size <= 0) return len + 1;
    strncpy(buf, s, size - 1);
    buf[size - 1] = 0;
    return 0;
}

/* ---- name/value lists ---- */
typedef struct entry { char *name; char *value; int type; int key; struct entry *next; } entry;
typedef struct { entry *first; int count; } list;

static entry *list_find(list *l, const char *name)
{
    entry *e;
    for (e = l->first; e; e = e->next) if (name && e->name && strcmp(e->name, name) == 0) return e;
    return NULL;
}
static entry *list_findkey(list *l, int key)
{
    entry *e;
    for (e = l->first; e; e = e->next) if (!e->name && e->key == key) return e;
    return NULL;
}
static entry *list_at(list *l, int index)
{
    entry *e = l->first;
    while (e && index-- > 0) e = e->next;
    return e;
}
static entry *list_add(list *l)
{
    entry *e = calloc(1, sizeof(entry)), **p = &l->first;
    while (*p) p = &(*p)->next;
    *p = e; l->count++;
    return e;
}
static void list_set(list *l, const char *name, const char *value, int type)
{
    entry *e = list_find(l, name);
    if (!e) { e = list_add(l); e->name = dupstr(name); }
    free(e->value); e->value = dupstr(value); e->type = type;
}
static void list_setkey(list *l, int key, const char *value, int ivalue)
{
    entry *e = list_findkey(l, key);
    if (!e) { e = list_add(l); e->key = key; }
    free(e->value); e->value = value ? dupstr(value) : NULL; e->type = ivalue;
}
static void list_clear(list *l)
{
    entry *e = l->first, *n;
    while (e) { n = e->next; free(e->name); free(e->value); free(e); e = n; }
    l->first = NULL; l->count = 0;
}

/* ---- DOM ---- */
typedef struct node {
    int used;
    char *type;
    list props;
    list objects;      /* name -> handle (in key) */
    int *kids; int nkids; int capkids;
} node;

static node *nodes; static int nnodes, capnodes;
static int next_object_id = 1;

static node *getnode(int h) { return (h > 0 && h <= nnodes && nodes[h - 1].used) ? &nodes[h - 1] : NULL; }

static int newnode(const char *type)
{
    node *n;
    if (nnodes == capnodes) { capnodes = capnodes ? capnodes * 2 : 64; nodes = realloc(nodes, capnodes * sizeof(node)); }
    n = &nodes[nnodes++];
    memset(n, 0, sizeof(node));
    n->used = 1; n->type = dupstr(type);
    return nnodes;
}

static void freenode(int h)
{
    node *n = getnode(h); entry *e; int i;
    if (!n) return;
    n->used = 0;
    for (e = n->objects.first; e; e = e->next) freenode(e->key);
    for (i = 0; i < n->nkids; i++) freenode(n->kids[i]);
    list_clear(&n->props); list_clear(&n->objects);
    free(n->kids); free(n->type);
    n->kids = NULL; n->type = NULL;
}

static void insertkid(node *n, int pos, int h)
{
    if (n->nkids == n->capkids) { n->capkids = n->capkids ? n->capkids * 2 : 8; n->kids = realloc(n->kids, n->capkids * sizeof(int)); }
    memmove(n->kids + pos + 1, n->kids + pos, (n->nkids - pos) * sizeof(int));
    n->kids[pos] = h; n->nkids++;
}

/* A created object knows its type ("Text", or "LLX" with the extension name after the colon),
   gets a project-wide id and is named after its type until it is renamed. */
static int createobject(const char *type)
{
    int h = newnode(type);
    node *n = getnode(h);
    const char *colon = strchr(type ? type : "", ':');
    char buf[32];
    if (colon) {
        char *kind = dupstr(type); kind[colon - type] = 0;
        list_set(&n->props, "ObjectType", kind, 0); free(kind);
        list_set(&n->props, "ObjectTypeLLX", colon + 1, 0);
        list_set(&n->props, "Name", colon + 1, 0);
    } else {
        list_set(&n->props, "ObjectType", type, 0);
        list_set(&n->props, "Name", type, 0);
    }
    sprintf(buf, "%d", next_object_id++);
    list_set(&n->props, "ID", buf, 0);
    return h;
}

/* ---- jobs ---- */
#define MAXJOBS 64
typedef struct job {
    int used;
    int language;
    ll_callback callback;
    list options, optionstrings, printoptions, printoptionstrings, designeroptionstrings;
    list variables, fields, chartfields, sumvars, sortorders, tables, projectparams, xparams;
    int project; int projecttype; char *projectpath;
    char *temppath;
    char experror[256];
} job;

static job jobs[MAXJOBS];
static int dlgboxmode;
static int debugmode;

static job *getjob(int h) { return (h > 0 && h <= MAXJOBS && jobs[h - 1].used) ? &jobs[h - 1] : NULL; }

int LlJobOpen(int nLanguage)
{
    int i;
    for (i = 0; i < MAXJOBS; i++)
        if (!jobs[i].used) {
            memset(&jobs[i], 0, sizeof(job));
            jobs[i].used = 1; jobs[i].language = nLanguage;
            return i + 1;
        }
    return ERR_GENERIC;
}

int LlJobOpenLCID(int nLCID) { return LlJobOpen(-1); }

static void closeproject(job *j)
{
    if (j->project) freenode(j->project);
    j->project = 0;
    free(j->projectpath); j->projectpath = NULL;
}

void LlJobClose(int hLlJob)
{
    job *j = getjob(hLlJob);
    if (!j) return;
    closeproject(j);
    list_clear(&j->options); list_clear(&j->optionstrings); list_clear(&j->printoptions);
    list_clear(&j->printoptionstrings); list_clear(&j->designeroptionstrings);
    list_clear(&j->variables); list_clear(&j->fields); list_clear(&j->chartfields); list_clear(&j->sumvars);
    list_clear(&j->sortorders); list_clear(&j->tables); list_clear(&j->projectparams); list_clear(&j->xparams);
    free(j->temppath);
    j->used = 0;
}

void LlSetDebug(int nOnOff) { debugmode = nOnOff; }
void LlDebugOutputA(int nIndent, const char *pszText) { if (debugmode) fprintf(stderr, "%*s%s\n", nIndent > 0 ? nIndent * 2 : 0, "", pszText ? pszText : ""); }

int LlGetVersion(int nCmd) { return nCmd == 1 ? 14 : 0; }

int LlSetNotificationCallback(int hLlJob, ll_callback callback)
{
    job *j = getjob(hLlJob);
    if (!j) return ERR_BAD_HANDLE;
    j->callback = callback;
    return 0;
}

int LlGetErrortextA(int nIndex, char *pszBuffer, int nBufSize)
{
    const char *t;
    switch (nIndex) {
    case ERR_BAD_HANDLE: t = "Invalid job handle."; break;
    case ERR_NO_PRINTER: t = "No printer available."; break;
    case ERR_PARAMETER: t = "Parameter error."; break;
    case ERR_UNKNOWN: t = "Unknown property or object."; break;
    case ERR_NOT_FOUND: t = "File not found."; break;
    case ERR_NO_DESIGNER: t = "The designer and the dialogs are not available."; break;
    case ERR_CREATE_FILE: t = "The file cannot be created."; break;
    case ERR_BUFFER: t = "Buffer too small."; break;
    case ERR_EXPRESSION: t = "Expressions are not evaluated."; break;
    default: t = "Error."; break;
    }
    return copyout(t, pszBuffer, nBufSize);
}

/* ---- variables, fields, chart fields ---- */
static int define(int hLlJob, int which, const char *name, const char *contents, int type)
{
    job *j = getjob(hLlJob);
    list *l;
    if (!j) return ERR_BAD_HANDLE;
    if (!name || !*name) return ERR_PARAMETER;
    l = which == 0 ? &j->variables : which == 1 ? &j->fields : which == 2 ? &j->chartfields : &j->sumvars;
    list_set(l, name, contents, type);
    return 0;
}
static char *handletext(void *h) { static char buf[32]; sprintf(buf, "%p", h); return buf; }

int LlDefineVariableA(int j, const char *n, const char *c) { return define(j, 0, n, c, 0); }
int LlDefineVariableExtA(int j, const char *n, const char *c, int t, int p) { return define(j, 0, n, c, t); }
int LlDefineVariableExtHandleA(int j, const char *n, void *h, int t, int p) { return define(j, 0, n, handletext(h), t); }
void LlDefineVariableStart(int h) { job *j = getjob(h); if (j) list_clear(&j->variables); }
int LlDefineFieldA(int j, const char *n, const char *c) { return define(j, 1, n, c, 0); }
int LlDefineFieldExtA(int j, const char *n, const char *c, int t, int p) { return define(j, 1, n, c, t); }
int LlDefineFieldExtHandleA(int j, const char *n, void *h, int t, int p) { return define(j, 1, n, handletext(h), t); }
void LlDefineFieldStart(int h) { job *j = getjob(h); if (j) list_clear(&j->fields); }
void LlDefineChartFieldStart(int h) { job *j = getjob(h); if (j) list_clear(&j->chartfields); }
int LlDefineChartFieldExtA(int j, const char *n, const char *c, int t, int p) { return define(j, 2, n, c, t); }
int LlDefineSumVariableA(int j, const char *n, const char *c) { return define(j, 3, n, c, 0); }

static int contents(int hLlJob, int which, const char *name, char *buf, int size, int wanttype)
{
    job *j = getjob(hLlJob);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    e = list_find(which == 0 ? &j->variables : which == 1 ? &j->fields : which == 2 ? &j->chartfields : &j->sumvars, name);
    if (!e) return ERR_UNKNOWN;
    if (wanttype) return e->type;
    return copyout(e->value, buf, size);
}
int LlGetVariableContentsA(int j, const char *n, char *b, int s) { return contents(j, 0, n, b, s, 0); }
int LlGetFieldContentsA(int j, const char *n, char *b, int s) { return contents(j, 1, n, b, s, 0); }
int LlGetChartFieldContentsA(int j, const char *n, char *b, int s) { return contents(j, 2, n, b, s, 0); }
int LlGetSumVariableContentsA(int j, const char *n, char *b, int s) { return contents(j, 3, n, b, s, 0); }
int LlGetUserVariableContentsA(int j, const char *n, char *b, int s) { return getjob(j) ? ERR_UNKNOWN : ERR_BAD_HANDLE; }
int LlGetVariableTypeA(int j, const char *n) { return contents(j, 0, n, NULL, 0, 1); }
int LlGetFieldTypeA(int j, const char *n) { return contents(j, 1, n, NULL, 0, 1); }

/* Without a running print every identifier counts as used. */
int LlPrintIsVariableUsedA(int j, const char *n) { return getjob(j) ? 1 : ERR_BAD_HANDLE; }
int LlPrintIsFieldUsedA(int j, const char *n) { return getjob(j) ? 1 : ERR_BAD_HANDLE; }
int LlPrintIsChartFieldUsedA(int j, const char *n) { return getjob(j) ? 1 : ERR_BAD_HANDLE; }
int LlGetUsedIdentifiersA(int j, const char *project, char *buf, int size) { if (!getjob(j)) return ERR_BAD_HANDLE; return buf ? copyout("", buf, size) : 1; }

/* Enumeration positions: list number in the upper bits, index in the lower 16 bits. */
static list *enumlist(job *j, int which) { return which == 0 ? &j->variables : which == 1 ? &j->fields : &j->chartfields; }
static int enumfirst(int h, int which) { job *j = getjob(h); if (!j) return ERR_BAD_HANDLE; return enumlist(j, which)->count > 0 ? (which << 16) : ERR_GENERIC; }
int LlEnumGetFirstVar(int j, int f) { return enumfirst(j, 0); }
int LlEnumGetFirstField(int j, int f) { return enumfirst(j, 1); }
int LlEnumGetFirstChartField(int j, int f) { return enumfirst(j, 2); }
int LlEnumGetNextEntry(int h, int pos, int f)
{
    job *j = getjob(h);
    if (!j) return ERR_BAD_HANDLE;
    if (pos < 0 || (pos & 0xffff) + 1 >= enumlist(j, pos >> 16)->count) return ERR_GENERIC;
    return pos + 1;
}
int LlEnumGetEntryA(int h, int pos, char *name, int nsize, char *cont, int csize, int *handle, int *type)
{
    job *j = getjob(h);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    if (pos < 0 || (pos >> 16) > 2 || !(e = list_at(enumlist(j, pos >> 16), pos & 0xffff))) return ERR_PARAMETER;
    copyout(e->name, name, nsize); copyout(e->value, cont, csize);
    if (handle) *handle = 0;
    if (type) *type = e->type;
    return 0;
}

/* ---- options ---- */
/* Options set with job handle -1 are the engine's global options, kept apart from the jobs' own. */
static job globaloptions;
static job *optionjob(int h) { return h == -1 ? &globaloptions : getjob(h); }
static int setint(int h, int which, int index, int value)
{
    job *j = optionjob(h);
    if (!j) return ERR_BAD_HANDLE;
    list_setkey(which ? &j->printoptions : &j->options, index, NULL, value);
    return 0;
}
static int getint(int h, int which, int index)
{
    job *j = optionjob(h);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    e = list_findkey(which ? &j->printoptions : &j->options, index);
    return e ? e->type : 0;
}
static list *stringoptions(job *j, int which) { return which == 0 ? &j->optionstrings : which == 1 ? &j->printoptionstrings : &j->designeroptionstrings; }
static int setstr(int h, int which, int index, const char *value)
{
    job *j = optionjob(h);
    if (!j) return ERR_BAD_HANDLE;
    list_setkey(stringoptions(j, which), index, value ? value : "", 0);
    return 0;
}
static int getstr(int h, int which, int index, char *buf, int size)
{
    job *j = optionjob(h);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    e = list_findkey(stringoptions(j, which), index);
    return copyout(e ? e->value : "", buf, size);
}
int LlSetOption(int j, int m, int v) { return setint(j, 0, m, v); }
int LlGetOption(int j, int m) { return getint(j, 0, m); }
int LlPrintSetOption(int j, int m, int v) { return setint(j, 1, m, v); }
int LlPrintGetOption(int j, int m) { return getint(j, 1, m); }
int LlSetOptionStringA(int j, int i, const char *v) { return setstr(j, 0, i, v); }
int LlGetOptionStringA(int j, int i, char *b, int s) { return getstr(j, 0, i, b, s); }
int LlPrintSetOptionStringA(int j, int i, const char *v) { return setstr(j, 1, i, v); }
int LlPrintGetOptionStringA(int j, int i, char *b, int s) { return getstr(j, 1, i, b, s); }
int LlDesignerSetOptionStringA(int j, int i, const char *v) { return setstr(j, 2, i, v); }
int LlDesignerGetOptionStringA(int j, int i, char *b, int s) { return getstr(j, 2, i, b, s); }
void LlSetDlgboxMode(int nMode) { dlgboxmode = nMode; }
int LlGetDlgboxMode(void) { return dlgboxmode; }

/* ---- printing: there is no printer ---- */
static int noprinter(int h) { return getjob(h) ? ERR_NO_PRINTER : ERR_BAD_HANDLE; }
static int nodesigner(int h) { return getjob(h) ? ERR_NO_DESIGNER : ERR_BAD_HANDLE; }
static int accept(int h) { return getjob(h) ? 0 : ERR_BAD_HANDLE; }

int LlPrintStartA(int j, int t, const char *n, int o, int d) { return noprinter(j); }
int LlPrintWithBoxStartA(int j, int t, const char *n, int o, int b, void *w, const char *title) { return noprinter(j); }
int LlPrint(int j) { return noprinter(j); }
int LlPrintFields(int j) { return noprinter(j); }
int LlPrintFieldsEnd(int j) { return noprinter(j); }
int LlPrintAbort(int j) { return accept(j); }
int LlPrintEnd(int j, int pages) { return accept(j); }
int LlPrintCheckLineFit(int j) { return 1; }
int LlPrintGetCurrentPage(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetItemsPerPage(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetItemsPerTable(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetRemainingItemsPerTableA(int j, const char *f) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetRemainingSpacePerTableA(int j, const char *f, int d) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetPrinterInfoA(int j, char *prn, int nprn, char *port, int nport) { return noprinter(j); }
int LlPrintOptionsDialogA(int j, void *w, const char *t) { return noprinter(j); }
int LlPrintOptionsDialogTitleA(int j, void *w, const char *title, const char *t) { return noprinter(j); }
int LlPrintSelectOffsetEx(int j, void *w) { return noprinter(j); }
int LlPrintSetBoxTextA(int j, const char *t, int p) { return accept(j); }
int LlPrintUpdateBox(int j) { return accept(j); }
int LlPrinterSetupA(int j, void *w, int t, const char *n) { return noprinter(j); }
int LlSetPrinterToDefaultA(int j, int t, const char *n) { return noprinter(j); }
int LlPrintCopyPrinterConfigurationA(int j, const char *f, int fn) { return noprinter(j); }
int LlPrintGetColumnInfoA(int j, const char *o, int c, void *col) { return noprinter(j); }
int LlPrintEnableObjectA(int j, const char *o, int e) { return accept(j); }
int LlPrintGetSortOrderA(int j, char *b, int s) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintGetFilterExpressionA(int j, char *b, int s) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintWillMatchFilter(int j) { return getjob(j) ? 1 : ERR_BAD_HANDLE; }
int LlPrintDidMatchFilter(int j) { return getjob(j) ? 1 : ERR_BAD_HANDLE; }
int LlPrintResetObjectStates(int j) { return accept(j); }
int LlPrintResetProjectState(int j) { return accept(j); }
int LlPrintDeclareChartRow(int j, int f) { return accept(j); }
int LlPrintGetChartObjectCount(int j, int t) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintDbGetCurrentTableA(int j, char *b, int s, int c) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetCurrentTableRelationA(int j, char *b, int s) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetCurrentTableSortOrderA(int j, char *b, int s) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetRootTableCount(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlSetPrinterInPrinterFileW(int j, int t, const uint16_t *n, int p, const uint16_t *prn, int dm) { return noprinter(j); }
int LlGetPrinterFromPrinterFileW(int j, int t, const uint16_t *n, int p, uint16_t *prn, int *nprn, void *dm, int *ndm)
{
    if (nprn) *nprn = 0;
    if (ndm) *ndm = 0;
    return noprinter(j);
}
int LlSetPrinterDefaultsDirA(int j, const char *d) { return accept(j); }
int LlSetFileExtensionsA(int j, int t, const char *o, const char *p, const char *s) { return accept(j); }
int LlCreateSketchA(int j, int t, const char *n) { return nodesigner(j); }

/* ---- designer, dialogs and preview windows are not available ---- */
int LlDefineLayoutA(int j, void *w, const char *t, int ty, const char *n) { return nodesigner(j); }
int LlDlgEditLineA(int j, void *w, const char *b, int s) { return nodesigner(j); }
int LlDlgEditLineExA(int j, void *w, char *b, int s, int p, const char *t, int tb, int r) { return nodesigner(j); }
int LlSelectFileDlgTitleExA(int j, void *w, const char *t, int ty, char *b, int s, int r) { return nodesigner(j); }
int LlPreviewDisplayA(int j, const char *o, const char *p, void *w) { return nodesigner(j); }
int LlPreviewDisplayExA(int j, const char *o, const char *p, void *w, int n, int po) { return nodesigner(j); }
int LlDesignerInvokeAction(int j, int id) { return nodesigner(j); }
int LlDesignerRefreshWorkspace(int j) { return nodesigner(j); }
int LlDesignerFileOpenA(int j, const char *f, int fl) { return nodesigner(j); }
int LlDesignerFileSaveA(int j, int fl) { return nodesigner(j); }
int LlDesignerAddActionA(int j, int id, int f, const char *m, const char *h, const char *t, int i, int p) { return accept(j); }
int LlDesignerProhibitAction(int j, int id) { return accept(j); }
int LlDesignerProhibitFunctionA(int j, const char *f) { return accept(j); }
int LlDesignerProhibitEditingObjectA(int j, const char *o) { return accept(j); }
int LlViewerProhibitAction(int j, int id) { return accept(j); }
int LlAddCtlSupportA(void *w, int f, const char *ini) { return 0; }
int LlAssociatePreviewControl(int j, void *w, int f) { return accept(j); }

int LlPreviewSetTempPathA(int h, const char *path)
{
    job *j = getjob(h);
    if (!j) return ERR_BAD_HANDLE;
    free(j->temppath); j->temppath = dupstr(path);
    return 0;
}
int LlPreviewDeleteFilesA(int j, const char *p, const char *path) { return accept(j); }

/* ---- expressions are not evaluated ---- */
int LlExprParseA(int h, const char *text, int fields)
{
    job *j = getjob(h);
    if (!j) return 0;
    snprintf(j->experror, sizeof j->experror, "Expressions are not evaluated: %s", text ? text : "");
    return 0;
}
int LlExprType(int j, int e) { return getjob(j) ? ERR_EXPRESSION : ERR_BAD_HANDLE; }
void LlExprErrorA(int h, char *b, int s) { job *j = getjob(h); copyout(j ? j->experror : "", b, s); }
void LlExprFree(int j, int e) { }
int LlExprEvaluateA(int j, int e, char *b, int s) { return getjob(j) ? ERR_EXPRESSION : ERR_BAD_HANDLE; }
int LlExprEvaluateVar(int j, int e, void *var, int r) { return getjob(j) ? ERR_EXPRESSION : ERR_BAD_HANDLE; }

/* ---- sort orders, tables, parameters ---- */
int LlDefineSortOrderStart(int h) { job *j = getjob(h); if (!j) return ERR_BAD_HANDLE; list_clear(&j->sortorders); return 0; }
int LlDefineSortOrderA(int h, const char *id, const char *text) { job *j = getjob(h); if (!j) return ERR_BAD_HANDLE; list_set(&j->sortorders, id, text, 0); return 0; }
int LlDbAddTableA(int h, const char *id, const char *display) { job *j = getjob(h); if (!j) return ERR_BAD_HANDLE; if (!id) { list_clear(&j->tables); return 0; } list_set(&j->tables, id, display, 0); return 0; }
int LlDbAddTableRelationA(int h, const char *t, const char *p, const char *r, const char *d) { return accept(h); }
int LlDbAddTableSortOrderA(int h, const char *t, const char *s, const char *d) { return accept(h); }
int LlDbSetMasterTableA(int h, const char *t) { return accept(h); }

static int setparam(int h, const char *name, const char *value, int flags)
{
    job *j = getjob(h);
    if (!j) return ERR_BAD_HANDLE;
    if (!name || !*name) return ERR_PARAMETER;
    list_set(&j->projectparams, name, value, flags);
    return 0;
}
int LlSetDefaultProjectParameterA(int j, const char *p, const char *v, int f) { return setparam(j, p, v, f); }
int LlPrintSetProjectParameterA(int j, const char *p, const char *v, int f) { return setparam(j, p, v, f); }
int LlGetDefaultProjectParameterA(int h, const char *p, char *b, int s, int *flags)
{
    job *j = getjob(h);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    if (!(e = list_find(&j->projectparams, p))) return ERR_UNKNOWN;
    if (flags) *flags = e->type;
    return copyout(e->value, b, s);
}
int LlPrintGetProjectParameterA(int h, const char *p, int evaluated, char *b, int s, int flags)
{
    job *j = getjob(h);
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    if (!(e = list_find(&j->projectparams, p))) return ERR_UNKNOWN;
    return copyout(e->value, b, s);
}
int LlGetProjectParameterA(int j, const char *project, const char *p, char *b, int s) { return getjob(j) ? ERR_UNKNOWN : ERR_BAD_HANDLE; }

int LlXSetParameterA(int h, int type, const char *ext, const char *key, const char *value)
{
    job *j = getjob(h);
    char name[512];
    if (!j) return ERR_BAD_HANDLE;
    snprintf(name, sizeof name, "%d|%s|%s", type, ext ? ext : "", key ? key : "");
    list_set(&j->xparams, name, value, 0);
    return 0;
}
int LlXGetParameterA(int h, int type, const char *ext, const char *key, char *b, int s)
{
    job *j = getjob(h);
    char name[512];
    entry *e;
    if (!j) return ERR_BAD_HANDLE;
    snprintf(name, sizeof name, "%d|%s|%s", type, ext ? ext : "", key ? key : "");
    if (!(e = list_find(&j->xparams, name))) return ERR_UNKNOWN;
    return copyout(e->value, b, s);
}

/* ---- RTF texts: the text is kept, editing and display need a window ---- */
#define MAXRTF 64
static char *rtftexts[MAXRTF]; static int rtfused[MAXRTF];
static int rtfvalid(int h) { return h > 0 && h <= MAXRTF && rtfused[h - 1]; }
int LlRTFCreateObject(int j)
{
    int i;
    if (!getjob(j)) return ERR_BAD_HANDLE;
    for (i = 0; i < MAXRTF; i++) if (!rtfused[i]) { rtfused[i] = 1; rtftexts[i] = dupstr(""); return i + 1; }
    return ERR_GENERIC;
}
int LlRTFDeleteObject(int j, int h) { if (!rtfvalid(h)) return ERR_BAD_HANDLE; free(rtftexts[h - 1]); rtfused[h - 1] = 0; return 0; }
int LlRTFSetTextA(int j, int h, const char *t) { if (!rtfvalid(h)) return ERR_BAD_HANDLE; free(rtftexts[h - 1]); rtftexts[h - 1] = dupstr(t); return 0; }
int LlRTFGetTextLength(int j, int h, int f) { return rtfvalid(h) ? (int)strlen(rtftexts[h - 1]) : ERR_BAD_HANDLE; }
int LlRTFGetTextA(int j, int h, int f, char *b, int s) { return rtfvalid(h) ? copyout(rtftexts[h - 1], b, s) : ERR_BAD_HANDLE; }
int LlRTFEditObject(int j, int h, void *w, void *dc, int t, int modal) { return rtfvalid(h) ? ERR_NO_DESIGNER : ERR_BAD_HANDLE; }
int LlRTFCopyToClipboard(int j, int h) { return rtfvalid(h) ? ERR_NO_DESIGNER : ERR_BAD_HANDLE; }
int LlRTFDisplay(int j, int h, void *dc, int rc, int restart, void *state) { return rtfvalid(h) ? ERR_NO_DESIGNER : ERR_BAD_HANDLE; }
int LlRTFEditorProhibitAction(int j, int h, int id) { return rtfvalid(h) ? 0 : ERR_BAD_HANDLE; }

/* ---- blobs as text (base64) ---- */
static const char b64[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";
int LlConvertBLOBToStringA(const unsigned char *bytes, int n, char *buf, int size, int compress)
{
    int need = ((n + 2) / 3) * 4 + 1, i, o = 0;
    if (!buf || size <= 0) return need;
    if (size < need) return ERR_BUFFER;
    for (i = 0; i < n; i += 3) {
        unsigned v = bytes[i] << 16 | (i + 1 < n ? bytes[i + 1] << 8 : 0) | (i + 2 < n ? bytes[i + 2] : 0);
        buf[o++] = b64[v >> 18 & 63]; buf[o++] = b64[v >> 12 & 63];
        buf[o++] = i + 1 < n ? b64[v >> 6 & 63] : '=';
        buf[o++] = i + 2 < n ? b64[v & 63] : '=';
    }
    buf[o] = 0;
    return 0;
}
int LlConvertStringToHGLOBALA(const char *text, void **handle)
{
    size_t len = text ? strlen(text) : 0, i;
    unsigned char *out = malloc(len / 4 * 3 + 3);
    int o = 0, bits = 0; unsigned v = 0;
    for (i = 0; i < len; i++) {
        const char *p = strchr(b64, text[i]);
        if (text[i] == '=' || !p) continue;
        v = v << 6 | (unsigned)(p - b64); bits += 6;
        if (bits >= 8) { bits -= 8; out[o++] = (unsigned char)(v >> bits); }
    }
    *handle = out;
    return 0;
}

/* ---- projects and the object model ---- */
static void writestr(FILE *f, const char *s)
{
    for (; s && *s; s++) {
        if (*s == '\\') fputs("\\\\", f); else if (*s == '\n') fputs("\\n", f);
        else if (*s == '\t') fputs("\\t", f); else if (*s == '\r') fputs("\\r", f); else fputc(*s, f);
    }
}
static void writenode(FILE *f, int h)
{
    node *n = getnode(h); entry *e; int i;
    fputs("O\t", f); writestr(f, n->type); fputc('\n', f);
    for (e = n->props.first; e; e = e->next) { fputs("P\t", f); writestr(f, e->name); fputc('\t', f); writestr(f, e->value); fputc('\n', f); }
    for (e = n->objects.first; e; e = e->next) { fputs("N\t", f); writestr(f, e->name); fputc('\n', f); writenode(f, e->key); }
    for (i = 0; i < n->nkids; i++) { fputs("C\n", f); writenode(f, n->kids[i]); }
    fputs("E\n", f);
}

static char *readline(FILE *f)
{
    static char *line; static size_t cap;
    size_t len = 0; int c;
    while ((c = fgetc(f)) != EOF && c != '\n') {
        if (len + 2 > cap) { cap = cap ? cap * 2 : 256; line = realloc(line, cap); }
        line[len++] = (char)c;
    }
    if (c == EOF && len == 0) return NULL;
    if (!line) { cap = 256; line = malloc(cap); }
    line[len] = 0;
    return line;
}
static char *unescape(const char *s)
{
    char *d = malloc(strlen(s) + 1), *o = d;
    for (; *s; s++) {
        if (*s == '\\' && s[1]) { s++; *o++ = *s == 'n' ? '\n' : *s == 't' ? '\t' : *s == 'r' ? '\r' : *s; }
        else *o++ = *s;
    }
    *o = 0;
    return d;
}
/* Reads one node whose "O" line has been read; returns its handle or 0 on a damaged file. */
static int readnode(FILE *f, const char *type)
{
    char *t = unescape(type), *line;
    int h = newnode(t), sub, id;
    free(t);
    while ((line = readline(f)) != NULL) {
        if (strcmp(line, "E") == 0) return h;
        if (strncmp(line, "P\t", 2) == 0) {
            char *tab = strchr(line + 2, '\t'), *name, *value;
            if (!tab) break;
            *tab = 0; name = unescape(line + 2); value = unescape(tab + 1);
            list_set(&getnode(h)->props, name, value, 0);
            if (strcmp(name, "ID") == 0 && (id = atoi(value)) >= next_object_id) next_object_id = id + 1;
            free(name); free(value);
        } else if (strncmp(line, "N\t", 2) == 0) {
            char *name = unescape(line + 2);
            if (!(line = readline(f)) || strncmp(line, "O\t", 2) != 0 || !(sub = readnode(f, line + 2))) { free(name); break; }
            list_setkey(&getnode(h)->objects, sub, NULL, 0);
            free(list_findkey(&getnode(h)->objects, sub)->name);
            list_findkey(&getnode(h)->objects, sub)->name = name;
        } else if (strcmp(line, "C") == 0) {
            node *n;
            if (!(line = readline(f)) || strncmp(line, "O\t", 2) != 0 || !(sub = readnode(f, line + 2))) break;
            n = getnode(h);
            insertkid(n, n->nkids, sub);
        } else break;
    }
    freenode(h);
    return 0;
}

int LlProjectOpenA(int hLlJob, int nObjType, const char *pszProjectName, int nFlags)
{
    job *j = getjob(hLlJob);
    FILE *f = NULL;
    int root = 0;
    if (!j) return ERR_BAD_HANDLE;
    closeproject(j);
    if (pszProjectName && *pszProjectName && !(nFlags & DOM_CREATENEW)) f = fopen(pszProjectName, "r");
    if (f) {
        char *line = readline(f);
        if (line && strncmp(line, "LL14PROJECT\t", 12) == 0 && (line = readline(f)) && strncmp(line, "O\t", 2) == 0)
            root = readnode(f, line + 2);
        fclose(f);
        if (!root) return ERR_GENERIC;
    } else {
        if (!(nFlags & (DOM_CREATE | DOM_CREATENEW))) return ERR_NOT_FOUND;
        root = newnode("Project");
    }
    j->project = root;
    j->projecttype = nObjType;
    j->projectpath = dupstr(pszProjectName);
    return 0;
}

int LlProjectSaveA(int hLlJob, const char *pszProjectName)
{
    job *j = getjob(hLlJob);
    const char *path;
    FILE *f;
    if (!j) return ERR_BAD_HANDLE;
    if (!j->project) return ERR_GENERIC;
    path = pszProjectName && *pszProjectName ? pszProjectName : j->projectpath;
    if (!path || !*path || !(f = fopen(path, "w"))) return ERR_CREATE_FILE;
    fprintf(f, "LL14PROJECT\t%d\n", j->projecttype);
    writenode(f, j->project);
    fclose(f);
    return 0;
}

int LlProjectClose(int hLlJob)
{
    job *j = getjob(hLlJob);
    if (!j) return ERR_BAD_HANDLE;
    closeproject(j);
    return 0;
}

int LlDomGetProject(int hLlJob, int *hDomObj)
{
    job *j = getjob(hLlJob);
    if (!j) return ERR_BAD_HANDLE;
    if (!j->project) return ERR_GENERIC;
    *hDomObj = j->project;
    return 0;
}

int LlDomGetPropertyA(int hDomObj, const char *pszName, char *pszBuffer, int nBufferSize)
{
    node *n = getnode(hDomObj);
    entry *e;
    if (!n) return ERR_BAD_HANDLE;
    if (!(e = list_find(&n->props, pszName))) return ERR_UNKNOWN;
    if (!pszBuffer) return (int)strlen(e->value) + 1;
    if (nBufferSize < (int)strlen(e->value) + 1) return ERR_BUFFER;
    strcpy(pszBuffer, e->value);
    return 0;
}

int LlDomSetPropertyA(int hDomObj, const char *pszName, const char *pszValue)
{
    node *n = getnode(hDomObj);
    if (!n) return ERR_BAD_HANDLE;
    if (!pszName || !*pszName) return ERR_PARAMETER;
    list_set(&n->props, pszName, pszValue, 0);
    return 0;
}

/* Named sub-objects (Font, Frame, Objects...) are made on first access. */
int LlDomGetObjectA(int hDomObj, const char *pszName, int *hDomSubObj)
{
    node *n = getnode(hDomObj);
    entry *e;
    int h;
    if (!n) return ERR_BAD_HANDLE;
    if (!pszName || !*pszName) return ERR_PARAMETER;
    if (!(e = list_find(&n->objects, pszName))) {
        h = newnode(pszName);
        n = getnode(hDomObj);
        e = list_add(&n->objects); e->name = dupstr(pszName); e->key = h;
    }
    *hDomSubObj = e->key;
    return 0;
}

int LlDomGetSubobjectCount(int hDomObj, int *nCount)
{
    node *n = getnode(hDomObj);
    if (!n) return ERR_BAD_HANDLE;
    *nCount = n->nkids;
    return 0;
}

int LlDomGetSubobject(int hDomObj, int nPosition, int *hDomSubObj)
{
    node *n = getnode(hDomObj);
    if (!n) return ERR_BAD_HANDLE;
    if (nPosition < 0 || nPosition >= n->nkids) return ERR_PARAMETER;
    *hDomSubObj = n->kids[nPosition];
    return 0;
}

int LlDomCreateSubobjectA(int hDomObj, int nPosition, const char *pszType, int *hDomSubObj)
{
    node *n = getnode(hDomObj);
    int h;
    if (!n) return ERR_BAD_HANDLE;
    if (nPosition < 0 || nPosition > n->nkids) return ERR_PARAMETER;
    h = createobject(pszType);
    insertkid(getnode(hDomObj), nPosition, h);
    *hDomSubObj = h;
    return 0;
}

int LlDomDeleteSubobject(int hDomObj, int nPosition)
{
    node *n = getnode(hDomObj);
    int h;
    if (!n) return ERR_BAD_HANDLE;
    if (nPosition < 0 || nPosition >= n->nkids) return ERR_PARAMETER;
    h = n->kids[nPosition];
    memmove(n->kids + nPosition, n->kids + nPosition + 1, (n->nkids - nPosition - 1) * sizeof(int));
    n->nkids--;
    freenode(h);
    return 0;
}
