/*
 * Stand-in for the gdi32.dll entry points that the 2D views reach when a tool draws its XOR cursor
 * (CyCore's Cursor.GdiXorDrawing, PrilaZo's Gdi32Api), built as libgdi32.so. Mono maps "gdi32.dll"
 * to libgdiplus, which has none of them, so Torvolio.CyCore.dll.config and Torvolio.PrilaZo.dll.config
 * map the assemblies' imports here. There is no device: pens, brushes, fonts and regions are kept as
 * objects with their attributes, each device context (the handle Graphics.GetHdc hands out) keeps
 * its selected objects, raster operation, background and text modes, origins, current position,
 * path state and saved states; the drawing calls move the current position and draw nothing.
 * Unknown handles are refused as Windows refuses them (NULL, FALSE, 0).
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef intptr_t HANDLE;

enum kind { FREE, PEN, BRUSH, FONT, REGION };
enum slot { SPEN, SBRUSH, SFONT, SLOTS };

struct object {
    enum kind kind;
    int stock;              /* stock objects are never deleted */
    int style, width, color; /* pen; brush colour */
    int x1, y1, x2, y2;      /* region */
    unsigned char logfont[92];
};

#define MAXOBJECTS 4096
#define FIRSTHANDLE 0x10000
static struct object objects[MAXOBJECTS];

struct state {
    HANDLE selected[SLOTS];
    HANDLE clip;
    int rop2, bkmode, textalign;
    int vx, vy, wx, wy;   /* viewport and window origins */
    int cx, cy;           /* current position */
    int inpath, haspath;
};

#define MAXDCS 64
#define MAXSAVES 16
static struct dc {
    HANDLE hdc;
    struct state now;
    struct state saved[MAXSAVES];
    int saves;
} dcs[MAXDCS];

static HANDLE stockobjects[20];

static struct object *find(HANDLE h)
{
    intptr_t i = h - FIRSTHANDLE;
    if (i < 0 || i >= MAXOBJECTS || objects[i].kind == FREE)
        return NULL;
    return &objects[i];
}

static HANDLE add(enum kind kind)
{
    int i;
    for (i = 0; i < MAXOBJECTS; i++)
        if (objects[i].kind == FREE) {
            memset(&objects[i], 0, sizeof objects[i]);
            objects[i].kind = kind;
            return FIRSTHANDLE + i;
        }
    return 0;
}

/* The state of a device context; a new one starts as Windows starts a DC: black pen, white
 * brush, system font, R2_COPYPEN, OPAQUE, origins at 0. */
static struct dc *dc(HANDLE hdc)
{
    int i, free = -1;
    if (hdc == 0)
        return NULL;
    for (i = 0; i < MAXDCS; i++) {
        if (dcs[i].hdc == hdc)
            return &dcs[i];
        if (free < 0 && dcs[i].hdc == 0)
            free = i;
    }
    if (free < 0)
        free = (int)(hdc % MAXDCS); /* reuse a slot: the oldest contexts are long released */
    memset(&dcs[free], 0, sizeof dcs[free]);
    dcs[free].hdc = hdc;
    dcs[free].now.rop2 = 13;  /* R2_COPYPEN */
    dcs[free].now.bkmode = 2; /* OPAQUE */
    return &dcs[free];
}

HANDLE GetStockObject(int i)
{
    struct object *o;
    if (i < 0 || i >= 20 || i == 9 || i > 18)
        return 0;
    if (stockobjects[i] == 0) {
        /* 0-5 brushes, 6-8 pens, 10-17 fonts, 18 the DC pen */
        enum kind kind = i <= 5 ? BRUSH : (i <= 8 || i == 18) ? PEN : FONT;
        stockobjects[i] = add(kind);
        o = find(stockobjects[i]);
        if (o == NULL)
            return 0;
        o->stock = 1;
        o->style = (i == 5 || i == 8) ? 5 : 0; /* NULL_BRUSH / NULL_PEN: BS_NULL, PS_NULL */
        o->color = (i == 0 || i == 6) ? 0xFFFFFF : i == 1 ? 0xC0C0C0 : i == 2 ? 0x808080 : i == 3 ? 0x404040 : 0;
    }
    return stockobjects[i];
}

HANDLE CreatePen(int style, int width, int color)
{
    HANDLE h;
    if (style < 0 || style > 6)
        return 0;
    h = add(PEN);
    if (h) {
        find(h)->style = style;
        find(h)->width = width;
        find(h)->color = color;
    }
    return h;
}

HANDLE CreateSolidBrush(int color)
{
    HANDLE h = add(BRUSH);
    if (h)
        find(h)->color = color;
    return h;
}

HANDLE CreateRectRgn(int x1, int y1, int x2, int y2)
{
    HANDLE h = add(REGION);
    if (h) {
        struct object *o = find(h);
        o->x1 = x1 < x2 ? x1 : x2; o->x2 = x1 < x2 ? x2 : x1;
        o->y1 = y1 < y2 ? y1 : y2; o->y2 = y1 < y2 ? y2 : y1;
    }
    return h;
}

/* The LOGFONT as the caller hands it (92 bytes with a Unicode face name, 60 with an ANSI one). */
HANDLE CreateFontIndirect(const void *logfont)
{
    HANDLE h;
    if (logfont == NULL)
        return 0;
    h = add(FONT);
    if (h)
        memcpy(find(h)->logfont, logfont, 60);
    return h;
}
HANDLE CreateFontIndirectA(const void *logfont) { return CreateFontIndirect(logfont); }
HANDLE CreateFontIndirectW(const void *logfont)
{
    HANDLE h = CreateFontIndirect(logfont);
    if (h)
        memcpy(find(h)->logfont, logfont, 92);
    return h;
}

/* Selecting a region copies it as the clip region and answers the region's complexity. */
HANDLE SelectObject(HANDLE hdc, HANDLE h)
{
    struct dc *d = dc(hdc);
    struct object *o = find(h);
    HANDLE old;
    enum slot slot;
    if (d == NULL || o == NULL)
        return 0;
    if (o->kind == REGION) {
        HANDLE copy = CreateRectRgn(o->x1, o->y1, o->x2, o->y2);
        if (copy == 0)
            return 0;
        if (find(d->now.clip))
            find(d->now.clip)->kind = FREE;
        d->now.clip = copy;
        return (HANDLE)(o->x1 == o->x2 || o->y1 == o->y2 ? 1 : 2); /* NULLREGION, SIMPLEREGION */
    }
    slot = o->kind == PEN ? SPEN : o->kind == BRUSH ? SBRUSH : SFONT;
    old = d->now.selected[slot];
    if (old == 0)
        old = GetStockObject(slot == SPEN ? 7 : slot == SBRUSH ? 0 : 13); /* BLACK_PEN, WHITE_BRUSH, SYSTEM_FONT */
    d->now.selected[slot] = h;
    return old;
}

/* A stock object or one still selected into a context is not deleted (as on Windows). */
int DeleteObject(HANDLE h)
{
    struct object *o = find(h);
    int i, s;
    if (o == NULL)
        return 0;
    if (o->stock)
        return 1;
    for (i = 0; i < MAXDCS; i++)
        for (s = 0; s < SLOTS; s++)
            if (dcs[i].hdc && dcs[i].now.selected[s] == h)
                return 0;
    o->kind = FREE;
    return 1;
}

int SelectClipRgn(HANDLE hdc, HANDLE hrgn)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0; /* ERROR */
    if (hrgn == 0) {
        if (find(d->now.clip))
            find(d->now.clip)->kind = FREE;
        d->now.clip = 0;
        return 2;
    }
    return find(hrgn) && find(hrgn)->kind == REGION ? (int)SelectObject(hdc, hrgn) : 0;
}

static int origin(HANDLE hdc, int x, int y, int32_t *old, int window)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0;
    if (old) {
        old[0] = window ? d->now.wx : d->now.vx;
        old[1] = window ? d->now.wy : d->now.vy;
    }
    if (window) { d->now.wx = x; d->now.wy = y; }
    else { d->now.vx = x; d->now.vy = y; }
    return 1;
}
int SetViewportOrgEx(HANDLE hdc, int x, int y, int32_t *old) { return origin(hdc, x, y, old, 0); }
int SetWindowOrgEx(HANDLE hdc, int x, int y, int32_t *old) { return origin(hdc, x, y, old, 1); }

int SetROP2(HANDLE hdc, int mode)
{
    struct dc *d = dc(hdc);
    int old;
    if (d == NULL || mode < 1 || mode > 16)
        return 0;
    old = d->now.rop2;
    d->now.rop2 = mode;
    return old;
}

int SetBkMode(HANDLE hdc, int mode)
{
    struct dc *d = dc(hdc);
    int old;
    if (d == NULL || (mode != 1 && mode != 2))
        return 0;
    old = d->now.bkmode;
    d->now.bkmode = mode;
    return old;
}

int SetTextAlign(HANDLE hdc, int mode)
{
    struct dc *d = dc(hdc);
    int old;
    if (d == NULL)
        return -1; /* GDI_ERROR */
    old = d->now.textalign;
    d->now.textalign = mode;
    return old;
}

int SaveDC(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL || d->saves >= MAXSAVES)
        return 0;
    d->saved[d->saves++] = d->now;
    return d->saves;
}

/* A positive id restores that state, a negative one counts back from the last saved. */
int RestoreDC(HANDLE hdc, int id)
{
    struct dc *d = dc(hdc);
    int level;
    if (d == NULL)
        return 0;
    level = id < 0 ? d->saves + id + 1 : id;
    if (level < 1 || level > d->saves)
        return 0;
    d->now = d->saved[level - 1];
    d->saves = level - 1;
    return 1;
}

int MoveToEx(HANDLE hdc, int x, int y, int32_t *old)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0;
    if (old) { old[0] = d->now.cx; old[1] = d->now.cy; }
    d->now.cx = x;
    d->now.cy = y;
    return 1;
}

static int draw(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0;
    if (d->now.inpath)
        d->now.haspath = 1;
    return 1;
}

int LineTo(HANDLE hdc, int x, int y)
{
    if (!draw(hdc))
        return 0;
    dc(hdc)->now.cx = x;
    dc(hdc)->now.cy = y;
    return 1;
}
int Rectangle(HANDLE hdc, int l, int t, int r, int b) { return draw(hdc); }
int Ellipse(HANDLE hdc, int l, int t, int r, int b) { return draw(hdc); }
int Arc(HANDLE hdc, int l, int t, int r, int b, int xs, int ys, int xe, int ye) { return draw(hdc); }
int TextOut(HANDLE hdc, int x, int y, const void *text, int count) { return count >= 0 && draw(hdc); }
int TextOutA(HANDLE hdc, int x, int y, const void *text, int count) { return TextOut(hdc, x, y, text, count); }
int TextOutW(HANDLE hdc, int x, int y, const void *text, int count) { return TextOut(hdc, x, y, text, count); }

int BeginPath(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0;
    d->now.inpath = 1;
    d->now.haspath = 0;
    return 1;
}

int EndPath(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL || !d->now.inpath)
        return 0;
    d->now.inpath = 0;
    d->now.haspath = 1;
    return 1;
}

int AbortPath(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL)
        return 0;
    d->now.inpath = d->now.haspath = 0;
    return 1;
}

/* Filling uses up the closed path. */
int FillPath(HANDLE hdc)
{
    struct dc *d = dc(hdc);
    if (d == NULL || d->now.inpath || !d->now.haspath)
        return 0;
    d->now.haspath = 0;
    return 1;
}

/* The OpenGL renderer's window setup: there are no pixel formats here, so ChoosePixelFormat finds
   none (0), SetPixelFormat and SwapBuffers fail (0), and the renderer gives the window up as it does
   where no format fits. */
int ChoosePixelFormat(HANDLE hdc, const void *ppfd)
{
    (void)hdc;
    (void)ppfd;
    return 0;
}

int SetPixelFormat(HANDLE hdc, int iPixelFormat, const void *ppfd)
{
    (void)hdc;
    (void)iPixelFormat;
    (void)ppfd;
    return 0;
}

int SwapBuffers(HANDLE hdc)
{
    (void)hdc;
    return 0;
}
