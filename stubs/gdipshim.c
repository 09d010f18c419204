/* Stands in for a mend of libgdiplus 6.1 (Mono's System.Drawing) when printing. On a print page
 * (the PostScript surface Mono draws a print job on) its DrawString and MeasureString lay the text
 * out in points, while the page unit of a print page is 1/100 inch and lines, boxes and clips honour
 * it: text lands 100/72 times too far right and down and is clipped away. Preloaded (LD_PRELOAD,
 * built by stubs/hosts.sh), this converts the layout rectangle to points before the layout and
 * moves the drawing offset to match, on PostScript surfaces only (the measured box it leaves, as
 * libgdiplus converts that itself). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stddef.h>

typedef struct { float X, Y, Width, Height; } RectF;
typedef struct { float X, Y; } PointF;
#define K 0.72f /* points per 1/100 inch */
#define CAIRO_SURFACE_TYPE_PS 2

void *gdip_pango_setup_layout(void *ct, const void *str, int len, const void *font, const RectF *rc,
	RectF *box, PointF *offset, const void *format, int **removed)
{
	static void *(*real)(void *, const void *, int, const void *, const RectF *, RectF *, PointF *, const void *, int **);
	static void *(*target)(void *);
	static int (*type)(void *);
	if (!real) {
		real = dlsym(RTLD_NEXT, "gdip_pango_setup_layout");
		void *cairo = dlopen("libcairo.so.2", RTLD_LAZY | RTLD_NOLOAD);
		target = dlsym(cairo ? cairo : RTLD_DEFAULT, "cairo_get_target");
		type = dlsym(cairo ? cairo : RTLD_DEFAULT, "cairo_surface_get_type");
	}
	if (!rc || !target || !type || type(target(ct)) != CAIRO_SURFACE_TYPE_PS)
		return real(ct, str, len, font, rc, box, offset, format, removed);
	RectF p = { rc->X * K, rc->Y * K, rc->Width * K, rc->Height * K };
	void *layout = real(ct, str, len, font, &p, box, offset, format, removed);
	if (layout && offset) {  /* the caller moves to rc + offset, in points */
		offset->X += p.X - rc->X;
		offset->Y += p.Y - rc->Y;
	}
	return layout;
}
