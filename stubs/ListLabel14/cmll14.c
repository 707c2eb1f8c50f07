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
 *  - an export writes the variables and the rows of fields handed to it into the export file, in
 *    the plainest form of the file's format (see "export printing"); every other print start
 *    answers "no printer" (-11), every designer, dialog or preview window "not available" (-23);
 *    expressions are not evaluated (-45).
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
static void printfield(int hLlJob, const char *name, const char *contents);
static int define(int hLlJob, int which, const char *name, const char *contents, int type)
{
    job *j = getjob(hLlJob);
    list *l;
    if (!j) return ERR_BAD_HANDLE;
    if (!name || !*name) return ERR_PARAMETER;
    l = which == 0 ? &j->variables : which == 1 ? &j->fields : which == 2 ? &j->chartfields : &j->sumvars;
    list_set(l, name, contents, type);
    if (which == 1) printfield(hLlJob, name, contents);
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

/* ---- export printing ----
 * An export (the wrapper's print mode 1) writes what the program hands over: the variables as they
 * stand at the first page and, for every LlPrintFields, the fields defined since the last one, as a
 * row of the current table. The tables are walked as the wrapper's data binding declares them
 * (LlDbAddTable, LlDbAddTableRelation): every root table in turn, and after each row the child
 * tables of that row (answer -996 until each has been printed). At LlPrintEnd the rows go to the
 * export file in the plainest form of its format, chosen by the file's extension (.pdf, .htm or
 * .html, .csv, .rtf; any other: text). Printing and previews still answer that there is no printer. */
#define PRINT_EXPORT 1
#define PRNOPTSTR_EXPORT 0
#define PRNOPTSTR_DESTINATION 2
#define WRN_TABLECHANGE -996
#define MAXDEPTH 16

typedef struct relation { char *child, *parent, *name; struct relation *next; } relation;
typedef struct row { int variables; char *table; list cells; struct row *next; } row;
typedef struct printstate {
    int printing, pages;
    char *title;
    list pending;
    row *rows;
    char *stack[MAXDEPTH], *stackrel[MAXDEPTH]; int nextkid[MAXDEPTH], depth, root;
} printstate;

static relation *relations[MAXJOBS];
static printstate prints[MAXJOBS];

static void clearrelations(int h)
{
    relation *r, *n;
    if (!getjob(h)) return;
    for (r = relations[h - 1]; r; r = n) { n = r->next; free(r->child); free(r->parent); free(r->name); free(r); }
    relations[h - 1] = NULL;
}
static int addrelation(int h, const char *child, const char *parent, const char *name)
{
    relation *r, **p;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    if (!child || !parent) return ERR_PARAMETER;
    r = calloc(1, sizeof(relation));
    r->child = dupstr(child); r->parent = dupstr(parent); r->name = dupstr(name);
    for (p = &relations[h - 1]; *p; p = &(*p)->next) ;
    *p = r;
    return 0;
}
/* The tables that are no relation's child (the static table has no data); with names, the nth one. */
static int roottables(int h, const char **nth)
{
    entry *e; relation *r; int n = 0, want = nth && *nth ? atoi(*nth) : -1;
    for (e = getjob(h)->tables.first; e; e = e->next) {
        if (strcmp(e->name, "LLStaticTable") == 0) continue;
        for (r = relations[h - 1]; r && strcmp(r->child, e->name) != 0; r = r->next) ;
        if (r) continue;
        if (n++ == want) { *nth = e->name; return n; }
    }
    return n;
}
static const char *roottable(int h, int index) { char buf[16]; const char *p = buf; sprintf(buf, "%d", index); return roottables(h, &p) > index ? p : NULL; }
static relation *childrelation(int h, const char *parent, int index)
{
    relation *r;
    for (r = relations[h - 1]; r; r = r->next) if (strcmp(r->parent, parent) == 0 && index-- == 0) return r;
    return NULL;
}
static const char *currenttable(int h, int relationname)
{
    printstate *p = &prints[h - 1];
    if (!p->printing || p->depth == 0) return "";
    return relationname ? p->stackrel[p->depth - 1] : p->stack[p->depth - 1];
}
static void push(printstate *p, const char *table, const char *rel)
{
    if (p->depth == MAXDEPTH) return;
    p->stack[p->depth] = (char *)table; p->stackrel[p->depth] = (char *)(rel ? rel : ""); p->nextkid[p->depth] = 0;
    p->depth++;
}

static void clearrows(printstate *p)
{
    row *r, *n;
    for (r = p->rows; r; r = n) { n = r->next; free(r->table); list_clear(&r->cells); free(r); }
    p->rows = NULL;
    list_clear(&p->pending);
    free(p->title); p->title = NULL;
    p->printing = p->pages = p->depth = p->root = 0;
}
static row *addrow(printstate *p, int variables, const char *table)
{
    row *r = calloc(1, sizeof(row)), **q;
    r->variables = variables; r->table = dupstr(table);
    for (q = &p->rows; *q; q = &(*q)->next) ;
    *q = r;
    return r;
}

static void printfield(int h, const char *name, const char *contents)
{
    entry *e;
    if (!getjob(h) || !prints[h - 1].printing) return;
    /* the parent row's fields that the data binding defines again under a relation prefix */
    if (strchr(name, '@')) return;
    e = list_add(&prints[h - 1].pending); e->name = dupstr(name); e->value = dupstr(contents);
}

static int printstart(int h, const char *project, int mode)
{
    FILE *f; char first[16] = ""; const char *base;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    if (mode != PRINT_EXPORT) return ERR_NO_PRINTER;
    if (!project || !(f = fopen(project, "r"))) return ERR_NOT_FOUND;
    if (!fgets(first, sizeof first, f)) first[0] = 0;
    fclose(f);
    if (strncmp(first, "LL14PROJECT", 11) != 0) return ERR_GENERIC;
    clearrows(&prints[h - 1]);
    base = strrchr(project, '/'); if (!base) base = strrchr(project, '\\');
    prints[h - 1].title = dupstr(base ? base + 1 : project);
    if (strrchr(prints[h - 1].title, '.')) *strrchr(prints[h - 1].title, '.') = 0;
    prints[h - 1].printing = 1;
    if (roottable(h, 0)) push(&prints[h - 1], roottable(h, 0), "");
    return 0;
}

static int printpage(int h)
{
    printstate *p; entry *e; row *r;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    p = &prints[h - 1];
    if (!p->printing) return ERR_NO_PRINTER;
    if (p->pages++ == 0) {
        r = addrow(p, 1, "");
        for (e = getjob(h)->variables.first; e; e = e->next) { entry *c = list_add(&r->cells); c->name = dupstr(e->name); c->value = dupstr(e->value); }
    }
    return 0;
}

static int printfields(int h)
{
    printstate *p; row *r; relation *child;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    p = &prints[h - 1];
    if (!p->printing) return ERR_NO_PRINTER;
    r = addrow(p, 0, currenttable(h, 0));
    r->cells = p->pending;
    p->pending.first = NULL; p->pending.count = 0;
    if (p->depth > 0 && (child = childrelation(h, p->stack[p->depth - 1], 0)) != NULL) {
        p->nextkid[p->depth - 1] = 1;
        push(p, child->child, child->name);
        return WRN_TABLECHANGE;
    }
    return 0;
}

static int printfieldsend(int h)
{
    printstate *p; relation *child; const char *next;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    p = &prints[h - 1];
    if (!p->printing) return ERR_NO_PRINTER;
    list_clear(&p->pending);
    if (p->depth > 1) {
        p->depth--;
        if ((child = childrelation(h, p->stack[p->depth - 1], p->nextkid[p->depth - 1])) != NULL) {
            p->nextkid[p->depth - 1]++;
            push(p, child->child, child->name);
            return WRN_TABLECHANGE;
        }
        return 0;
    }
    if (p->depth == 1) {
        p->depth = 0;
        if ((next = roottable(h, ++p->root)) != NULL) { push(p, next, ""); return WRN_TABLECHANGE; }
    }
    return 0;
}

/* An export's "printer" is the export itself, its port the export file. */
static char *destination(job *j);
static int printerinfo(int h, char *prn, int nprn, char *port, int nport)
{
    char *path;
    if (!getjob(h)) return ERR_BAD_HANDLE;
    if (!prints[h - 1].printing) return ERR_NO_PRINTER;
    path = destination(getjob(h));
    copyout("Export", prn, nprn);
    copyout(path, port, nport);
    free(path);
    return 0;
}

/* ---- the export file ---- */
static const char *xparam(job *j, const char *key)
{
    entry *e; size_t n = strlen(key);
    for (e = j->xparams.first; e; e = e->next) {
        size_t len = strlen(e->name);
        if (len > n && e->name[len - n - 1] == '|' && strcmp(e->name + len - n, key) == 0 && e->value && *e->value) return e->value;
    }
    return NULL;
}
/* The destination: the print option's file name, else the export parameters' path and file. */
static char *destination(job *j)
{
    entry *e = list_findkey(&j->printoptionstrings, PRNOPTSTR_DESTINATION);
    const char *file, *dir; char *path;
    if (e && e->value && *e->value) return dupstr(e->value);
    if (!(file = xparam(j, "Export.File")) && !(file = xparam(j, "FileName"))) return NULL;
    if (!(dir = xparam(j, "Export.Path")) && !(dir = xparam(j, "PathName"))) return dupstr(file);
    path = malloc(strlen(dir) + strlen(file) + 2);
    sprintf(path, "%s%s%s", dir, dir[strlen(dir) - 1] == '/' ? "" : "/", file);
    return path;
}
static int endswith(const char *s, const char *end)
{
    size_t a = strlen(s), b = strlen(end);
    if (a < b) return 0;
    for (s += a - b; *s; s++, end++) if ((*s | 32) != (*end | 32)) return 0;
    return 1;
}
/* Next code point of a UTF-8 text (a stray byte counts as itself). */
static unsigned utf8next(const char **s)
{
    const unsigned char *p = (const unsigned char *)*s; unsigned c = *p++; int more = 0;
    if (c >= 0xF0 && c < 0xF8) { c &= 7; more = 3; } else if (c >= 0xE0) { c &= 15; more = 2; } else if (c >= 0xC0) { c &= 31; more = 1; }
    while (more-- > 0 && (*p & 0xC0) == 0x80) c = c << 6 | (*p++ & 63);
    *s = (const char *)p;
    return c;
}
static void putescaped(FILE *f, const char *s, int format)
{
    while (s && *s) {
        const char *start = s; unsigned c = utf8next(&s);
        if (format == 'h') { if (c == '<') fputs("&lt;", f); else if (c == '>') fputs("&gt;", f); else if (c == '&') fputs("&amp;", f); else fwrite(start, 1, s - start, f); }
        else if (format == 'c') { if (c == '"') fputs("\"\"", f); else fwrite(start, 1, s - start, f); }
        else if (format == 'r') { if (c == '\\' || c == '{' || c == '}') fprintf(f, "\\%c", c); else if (c < 128) fputc(c, f); else fprintf(f, "\\u%d?", c < 32768 ? (int)c : (int)c - 65536); }
        else if (format == 'p') { if (c == '(' || c == ')' || c == '\\') fprintf(f, "\\%c", c); else if (c < 32) fputc(' ', f); else if (c < 256) fputc(c, f); else fputc('?', f); }
        else fwrite(start, 1, s - start, f);
    }
}
/* A line of text: variables as "name: value", a row as its values between " | ", a heading as
   its table name and field names. */
static void putline(FILE *f, row *r, int heading, int format)
{
    entry *e;
    if (r->variables) return;
    if (heading && *r->table) { putescaped(f, r->table, format); fputs(": ", f); }
    else if (*r->table) fputs("  ", f);
    for (e = r->cells.first; e; e = e->next) { putescaped(f, heading ? e->name : e->value, format); if (e->next) fputs(" | ", f); }
}
static int sameheading(row *a, row *b)
{
    entry *x, *y;
    if (!a || a->variables || strcmp(a->table, b->table) != 0) return 0;
    for (x = a->cells.first, y = b->cells.first; x && y; x = x->next, y = y->next) if (strcmp(x->name, y->name) != 0) return 0;
    return !x && !y;
}

static void writetext(FILE *f, printstate *p, int format)
{
    row *r, *prev = NULL; entry *e;
    if (format == 'h') { fputs("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"><title>", f); putescaped(f, p->title, 'h'); fputs("</title></head><body>\n", f); }
    if (format == 'r') fputs("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Arial;}}\\f0\\fs20\n", f);
    for (r = p->rows; r; prev = r, r = r->next) {
        if (r->variables) {
            for (e = r->cells.first; e; e = e->next) {
                if (format == 'h') { fputs("<p>", f); putescaped(f, e->name, 'h'); fputs(": ", f); putescaped(f, e->value, 'h'); fputs("</p>\n", f); }
                else if (format == 'c') { fputc('"', f); putescaped(f, e->name, 'c'); fputs("\";\"", f); putescaped(f, e->value, 'c'); fputs("\"\n", f); }
                else { putescaped(f, e->name, format); fputs(": ", f); putescaped(f, e->value, format); fputs(format == 'r' ? "\\par\n" : "\n", f); }
            }
            continue;
        }
        if (format == 'h') {
            if (!sameheading(prev, r)) {
                if (prev && !prev->variables) fputs("</table>\n", f);
                fputs("<table border=\"1\"><caption>", f); putescaped(f, r->table, 'h'); fputs("</caption><tr>", f);
                for (e = r->cells.first; e; e = e->next) { fputs("<th>", f); putescaped(f, e->name, 'h'); fputs("</th>", f); }
                fputs("</tr>\n", f);
            }
            fputs("<tr>", f);
            for (e = r->cells.first; e; e = e->next) { fputs("<td>", f); putescaped(f, e->value, 'h'); fputs("</td>", f); }
            fputs("</tr>\n", f);
            if (!r->next) fputs("</table>\n", f);
        } else if (format == 'c') {
            if (!sameheading(prev, r)) {
                for (e = r->cells.first; e; e = e->next) { fputc('"', f); putescaped(f, e->name, 'c'); fputc('"', f); if (e->next) fputc(';', f); }
                fputc('\n', f);
            }
            for (e = r->cells.first; e; e = e->next) { fputc('"', f); putescaped(f, e->value, 'c'); fputc('"', f); if (e->next) fputc(';', f); }
            fputc('\n', f);
        } else {
            if (!sameheading(prev, r)) { putline(f, r, 1, format); fputs(format == 'r' ? "\\par\n" : "\n", f); }
            putline(f, r, 0, format); fputs(format == 'r' ? "\\par\n" : "\n", f);
        }
    }
    if (format == 'h') fputs("</body></html>\n", f);
    if (format == 'r') fputs("}\n", f);
}

/* A PDF of text pages (Helvetica, WinAnsi: the Latin-1 characters as their bytes), fifty lines a page. */
#define PDFLINES 50
static void writepdf(FILE *f, printstate *p)
{
    FILE *t = tmpfile(); char *text = NULL; long size, *offsets; int lines = 0, pages, i, objects;
    row *r, *prev = NULL; entry *e; char *line, *next;
    for (r = p->rows; r; prev = r, r = r->next) {
        if (r->variables) { for (e = r->cells.first; e; e = e->next) { putescaped(t, e->name, 'p'); fputs(": ", t); putescaped(t, e->value, 'p'); fputc('\n', t); } continue; }
        if (!sameheading(prev, r)) { putline(t, r, 1, 'p'); fputc('\n', t); }
        putline(t, r, 0, 'p'); fputc('\n', t);
    }
    size = ftell(t); rewind(t);
    text = calloc(size + 1, 1);
    if (fread(text, 1, size, t) != (size_t)size) size = 0;
    text[size] = 0; fclose(t);
    for (line = text; *line; line++) if (*line == '\n') lines++;
    pages = lines / PDFLINES + 1;
    objects = 3 + 2 * pages;
    offsets = calloc(objects + 1, sizeof(long));
    fputs("%PDF-1.4\n", f);
    offsets[1] = ftell(f); fputs("1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj\n", f);
    offsets[2] = ftell(f); fprintf(f, "2 0 obj << /Type /Pages /Count %d /Kids [", pages);
    for (i = 0; i < pages; i++) fprintf(f, " %d 0 R", 4 + 2 * i);
    fputs(" ] >> endobj\n", f);
    offsets[3] = ftell(f); fputs("3 0 obj << /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >> endobj\n", f);
    line = text;
    for (i = 0; i < pages; i++) {
        FILE *c = tmpfile(); long length; int n; char *stream;
        fputs("BT /F1 10 Tf 14 TL 40 800 Td\n", c);
        for (n = 0; n < PDFLINES && *line; n++, line = next + 1) {
            next = strchr(line, '\n'); *next = 0;
            fprintf(c, "(%s) Tj T*\n", line);
        }
        fputs("ET\n", c);
        length = ftell(c); rewind(c);
        stream = malloc(length + 1);
        if (fread(stream, 1, length, c) != (size_t)length) length = 0;
        fclose(c);
        offsets[4 + 2 * i] = ftell(f);
        fprintf(f, "%d 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents %d 0 R >> endobj\n", 4 + 2 * i, 5 + 2 * i);
        offsets[5 + 2 * i] = ftell(f);
        fprintf(f, "%d 0 obj << /Length %ld >> stream\n", 5 + 2 * i, length);
        fwrite(stream, 1, length, f);
        fputs("endstream endobj\n", f);
        free(stream);
    }
    size = ftell(f);
    fprintf(f, "xref\n0 %d\n0000000000 65535 f \n", objects + 1);
    for (i = 1; i <= objects; i++) fprintf(f, "%010ld 00000 n \n", offsets[i]);
    fprintf(f, "trailer << /Size %d /Root 1 0 R >>\nstartxref\n%ld\n%%%%EOF\n", objects + 1, size);
    free(offsets); free(text);
}

static int printstop(int h, int write)
{
    job *j = getjob(h); printstate *p; char *path; FILE *f; int result = 0;
    entry *target;
    if (!j) return ERR_BAD_HANDLE;
    p = &prints[h - 1];
    if (!p->printing) return 0;
    if (write) {
        if (!(path = destination(j))) result = ERR_PARAMETER;
        else if (!(f = fopen(path, "wb"))) result = ERR_CREATE_FILE;
        else {
            target = list_findkey(&j->printoptionstrings, PRNOPTSTR_EXPORT);
            if (endswith(path, ".pdf") || (target && target->value && endswith(target->value, "PDF"))) writepdf(f, p);
            else if (endswith(path, ".htm") || endswith(path, ".html")) writetext(f, p, 'h');
            else if (endswith(path, ".csv")) writetext(f, p, 'c');
            else if (endswith(path, ".rtf")) writetext(f, p, 'r');
            else writetext(f, p, 't');
            fclose(f);
        }
        free(path);
    }
    clearrows(p);
    return result;
}

/* ---- printing: there is no printer ---- */
static int noprinter(int h) { return getjob(h) ? ERR_NO_PRINTER : ERR_BAD_HANDLE; }
static int nodesigner(int h) { return getjob(h) ? ERR_NO_DESIGNER : ERR_BAD_HANDLE; }
static int accept(int h) { return getjob(h) ? 0 : ERR_BAD_HANDLE; }

int LlPrintStartA(int j, int t, const char *n, int o, int d) { return printstart(j, n, o); }
int LlPrintWithBoxStartA(int j, int t, const char *n, int o, int b, void *w, const char *title) { return printstart(j, n, o); }
int LlPrint(int j) { return printpage(j); }
int LlPrintFields(int j) { return printfields(j); }
int LlPrintFieldsEnd(int j) { return printfieldsend(j); }
int LlPrintAbort(int j) { return printstop(j, 0); }
int LlPrintEnd(int j, int pages) { return printstop(j, 1); }
int LlPrintCheckLineFit(int j) { return 1; }
int LlPrintGetCurrentPage(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetItemsPerPage(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetItemsPerTable(int j) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetRemainingItemsPerTableA(int j, const char *f) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetRemainingSpacePerTableA(int j, const char *f, int d) { return getjob(j) ? 0 : ERR_BAD_HANDLE; }
int LlPrintGetPrinterInfoA(int j, char *prn, int nprn, char *port, int nport) { return printerinfo(j, prn, nprn, port, nport); }
/* The options dialog of a running export (its "printer" is the export) is taken as confirmed. */
static int printoptions(int h) { return getjob(h) && prints[h - 1].printing ? 0 : noprinter(h); }
int LlPrintOptionsDialogA(int j, void *w, const char *t) { return printoptions(j); }
int LlPrintOptionsDialogTitleA(int j, void *w, const char *title, const char *t) { return printoptions(j); }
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
int LlPrintDbGetCurrentTableA(int j, char *b, int s, int c) { return getjob(j) ? copyout(currenttable(j, 0), b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetCurrentTableRelationA(int j, char *b, int s) { return getjob(j) ? copyout(currenttable(j, 1), b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetCurrentTableSortOrderA(int j, char *b, int s) { return getjob(j) ? copyout("", b, s) : ERR_BAD_HANDLE; }
int LlPrintDbGetRootTableCount(int j) { return getjob(j) ? roottables(j, NULL) : ERR_BAD_HANDLE; }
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
int LlDbAddTableA(int h, const char *id, const char *display) { job *j = getjob(h); if (!j) return ERR_BAD_HANDLE; if (!id) { list_clear(&j->tables); clearrelations(h); return 0; } list_set(&j->tables, id, display, 0); return 0; }
int LlDbAddTableRelationA(int h, const char *t, const char *p, const char *r, const char *d) { return addrelation(h, t, p, r); }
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
