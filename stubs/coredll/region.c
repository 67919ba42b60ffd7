/*
 * Stand-in for coredll's region functions (GDI regions, used by 012_Schnaps to shape its splash window):
 * a region is a list of rectangles (right and bottom edges excluded); combining joins the lists, a point
 * is in the region when a rectangle holds it. Linux windows are not shaped: SetWindowRgn only checks its
 * arguments and leaves the region as it is.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define REGION_MAGIC 0x5247u
enum { RGN_AND = 1, RGN_OR = 2, RGN_COPY = 5 };
enum { RGN_ERROR = 0, NULLREGION = 1, SIMPLEREGION = 2, COMPLEXREGION = 3 };

typedef struct { int l, t, r, b; } rect;
typedef struct { unsigned magic; int count, size; rect *rects; } region;

static region *as_region(intptr_t h)
{
    region *r = (region *)h;
    return r && r->magic == REGION_MAGIC ? r : NULL;
}

static int add_rect(region *r, rect x)
{
    if (x.l >= x.r || x.t >= x.b) return 1;
    if (r->count == r->size) {
        int size = r->size ? r->size * 2 : 8;
        rect *grown = realloc(r->rects, size * sizeof(rect));
        if (!grown) return 0;
        r->rects = grown; r->size = size;
    }
    r->rects[r->count++] = x;
    return 1;
}

static int kind(const region *r) { return r->count == 0 ? NULLREGION : r->count == 1 ? SIMPLEREGION : COMPLEXREGION; }

intptr_t CreateRectRgn(int left, int top, int right, int bottom)
{
    region *r = calloc(1, sizeof *r);
    rect x = { left < right ? left : right, top < bottom ? top : bottom, left < right ? right : left, top < bottom ? bottom : top };
    if (!r) return 0;
    r->magic = REGION_MAGIC;
    add_rect(r, x);
    return (intptr_t)r;
}

int CombineRgn(intptr_t dest, intptr_t src1, intptr_t src2, int mode)
{
    region *d = as_region(dest), *a = as_region(src1), *b = as_region(src2), out = { REGION_MAGIC, 0, 0, NULL };
    int i, j, ok = 1;
    if (!d || !a || (mode != RGN_COPY && !b)) return RGN_ERROR;
    if (mode == RGN_COPY || mode == RGN_OR) {
        for (i = 0; i < a->count; i++) ok &= add_rect(&out, a->rects[i]);
        if (mode == RGN_OR)
            for (i = 0; i < b->count; i++) ok &= add_rect(&out, b->rects[i]);
    } else if (mode == RGN_AND) {
        for (i = 0; i < a->count; i++)
            for (j = 0; j < b->count; j++) {
                rect x = a->rects[i], y = b->rects[j];
                rect z = { x.l > y.l ? x.l : y.l, x.t > y.t ? x.t : y.t, x.r < y.r ? x.r : y.r, x.b < y.b ? x.b : y.b };
                ok &= add_rect(&out, z);
            }
    } else
        return RGN_ERROR;
    if (!ok) { free(out.rects); return RGN_ERROR; }
    free(d->rects);
    d->rects = out.rects; d->count = out.count; d->size = out.size;
    return kind(d);
}

int PtInRegion(intptr_t h, int x, int y)
{
    region *r = as_region(h);
    int i;
    if (!r) return 0;
    for (i = 0; i < r->count; i++)
        if (x >= r->rects[i].l && x < r->rects[i].r && y >= r->rects[i].t && y < r->rects[i].b) return 1;
    return 0;
}

intptr_t DeleteObject(intptr_t h)
{
    region *r = as_region(h);
    if (!r) return 0;
    r->magic = 0;
    free(r->rects);
    free(r);
    return 1;
}

int SetWindowRgn(intptr_t hwnd, intptr_t h, int redraw)
{
    (void)redraw;
    return hwnd && (!h || as_region(h));
}
