/*
 * Stand-in for the few functions of Windows' shell32, user32, kernel32, comctl32 and gdi32 that
 * the Emulator Manager reaches under Mono, which cannot load those DLLs. build.sh compiles this one
 * file into libshell32.so, libuser32.so, libkernel32.so, libcomctl32.so and libgdi32.so, which
 * Mono finds for DllImport("shell32.dll") and the rest on LD_LIBRARY_PATH (kernel32 preloaded: see
 * run).
 * Strings arrive as UTF-8. Icons are GDI+ bitmaps made through libgdiplus, which is what Mono's
 * Icon.FromHandle takes as an icon handle; cursors are X cursors, which is what Mono's Cursor takes.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define SHGFI_SMALLICON 0x1
#define SHGFI_USEFILEATTRIBUTES 0x10
#define SHGFI_ICON 0x100
#define SHGFI_SYSICONINDEX 0x4000
#define PIXEL_FORMAT_32BPP_ARGB 0x26200A
#define GDIPLUS_NOT_INITIALIZED 18

typedef struct {
    void *hIcon;
    int iIcon;
    int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

typedef struct {
    int fIcon;
    int xHotspot;
    int yHotspot;
    void *hbmMask;
    void *hbmColor;
} ICONINFO;

static void *symbol(const char *library, void **handle, const char *name)
{
    if (!*handle)
        *handle = dlopen(library, RTLD_LAZY);
    return *handle ? dlsym(*handle, name) : NULL;
}

static void *gdiplus(const char *name)
{
    static void *lib;
    return symbol("libgdiplus.so.0", &lib, name);
}

static void *x11(const char *name)
{
    static void *lib;
    return symbol("libX11.so.6", &lib, name);
}

/* A blank size x size icon. GDI+ is started here when the program has not started it yet. */
static void *blank_icon(int size)
{
    int (*create)(int, int, int, int, void *, void **) = gdiplus("GdipCreateBitmapFromScan0");
    int (*startup)(uintptr_t *, const void *, void *) = gdiplus("GdiplusStartup");
    void *bitmap = NULL;
    if (!create || !startup)
        return NULL;
    if (create(size, size, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &bitmap) == GDIPLUS_NOT_INITIALIZED) {
        uintptr_t token;
        struct { unsigned version; void *callback; int noThread; int noCodecs; } input = { 1, NULL, 0, 0 };
        startup(&token, &input, NULL);
        create(size, size, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &bitmap);
    }
    return bitmap;
}

/* There is no shell image list here: with SHGFI_SYSICONINDEX no handle and index 0 come back.
   With SHGFI_ICON a blank icon of 16 or 32 pixels comes back. As on Windows, a path that does not
   exist fails unless SHGFI_USEFILEATTRIBUTES says to go by its name alone. */
intptr_t SHGetFileInfo(const char *path, int attributes, SHFILEINFO *info, int size, int flags)
{
    struct stat st;
    (void)attributes; (void)size;
    if (!(flags & SHGFI_USEFILEATTRIBUTES) && (!path || stat(path, &st) != 0))
        return 0;
    info->iIcon = 0;
    if (flags & SHGFI_SYSICONINDEX)
        return 0;
    if (flags & SHGFI_ICON) {
        info->hIcon = blank_icon((flags & SHGFI_SMALLICON) ? 16 : 32);
        return info->hIcon != NULL;
    }
    return 0;
}

/* Cursors live on this library's own connection to the X display, which stays open. */
static void *display;
static unsigned long cursors[64];

/* A two-colour X cursor made from the colour bitmap (a GDI+ bitmap handle, as Mono's GetHbitmap
   gives): opaque pixels are shown, dark ones black and light ones white. */
void *CreateIconIndirect(ICONINFO *info)
{
    int (*width_of)(void *, unsigned *) = gdiplus("GdipGetImageWidth");
    int (*height_of)(void *, unsigned *) = gdiplus("GdipGetImageHeight");
    int (*pixel)(void *, int, int, unsigned *) = gdiplus("GdipBitmapGetPixel");
    void *(*open_display)(const char *) = x11("XOpenDisplay");
    unsigned long (*root)(void *) = x11("XDefaultRootWindow");
    unsigned long (*bitmap)(void *, unsigned long, const char *, unsigned, unsigned) = x11("XCreateBitmapFromData");
    unsigned long (*cursor)(void *, unsigned long, unsigned long, void *, void *, unsigned, unsigned) = x11("XCreatePixmapCursor");
    int (*free_pixmap)(void *, unsigned long) = x11("XFreePixmap");
    int (*flush)(void *) = x11("XFlush");
    struct { unsigned long pixel; unsigned short red, green, blue; char flags, pad; } black = { 0, 0, 0, 0, 7, 0 },
        white = { 0, 0xFFFF, 0xFFFF, 0xFFFF, 7, 0 };
    unsigned width = 0, height = 0, argb, x, y, i;
    unsigned long source, mask, made = 0;
    char *dark, *opaque;

    if (!width_of || !height_of || !pixel || !open_display || !cursor || !info->hbmColor)
        return NULL;
    if (!display && !(display = open_display(NULL)))
        return NULL;
    width_of(info->hbmColor, &width);
    height_of(info->hbmColor, &height);
    dark = calloc((width + 7) / 8 * height, 1);
    opaque = calloc((width + 7) / 8 * height, 1);
    for (y = 0; y < height; y++)
        for (x = 0; x < width; x++) {
            unsigned bit = y * ((width + 7) / 8) * 8 + x;
            pixel(info->hbmColor, x, y, &argb);
            if ((argb >> 24) >= 0x80)
                opaque[bit / 8] |= 1 << (bit % 8);
            if (((argb >> 16 & 0xFF) + (argb >> 8 & 0xFF) + (argb & 0xFF)) < 3 * 0x80)
                dark[bit / 8] |= 1 << (bit % 8);
        }
    source = bitmap(display, root(display), dark, width, height);
    mask = bitmap(display, root(display), opaque, width, height);
    made = cursor(display, source, mask, &black, &white, info->xHotspot, info->yHotspot);
    free_pixmap(display, source);
    free_pixmap(display, mask);
    flush(display);
    free(dark);
    free(opaque);
    for (i = 0; i < sizeof cursors / sizeof cursors[0]; i++)
        if (!cursors[i]) {
            cursors[i] = made;
            break;
        }
    return (void *)made;
}

/* Deletes a bitmap from GetHbitmap, which under Mono is a GDI+ bitmap of its own. */
int DeleteObject(void *object)
{
    int (*dispose)(void *) = gdiplus("GdipDisposeImage");
    return object && dispose && dispose(object) == 0;
}

/* Frees a cursor that CreateIconIndirect made, or disposes an icon that SHGetFileInfo made. */
int DestroyIcon(void *icon)
{
    int (*free_cursor)(void *, unsigned long) = x11("XFreeCursor");
    int (*flush)(void *) = x11("XFlush");
    unsigned i;
    for (i = 0; icon && i < sizeof cursors / sizeof cursors[0]; i++)
        if (cursors[i] == (unsigned long)icon) {
            cursors[i] = 0;
            free_cursor(display, (unsigned long)icon);
            flush(display);
            return 1;
        }
    return DeleteObject(icon);
}

intptr_t SendMessage(void *window, int message, intptr_t wParam, intptr_t lParam)
{
    (void)window; (void)message; (void)wParam; (void)lParam;
    return 0;
}

void *ImageList_GetIcon(void *list, int index, int flags)
{
    (void)list; (void)index; (void)flags;
    return NULL;
}

/* There are no short names here: an existing path is its own long name. Like Windows, a buffer
   too small gets nothing and the size it needs is returned; a missing path gives 0. */
int GetLongPathName(const char *shortPath, char *buffer, int size)
{
    struct stat st;
    int length;
    if (!shortPath || stat(shortPath, &st) != 0)
        return 0;
    length = (int)strlen(shortPath);
    if (length >= size)
        return length + 1;
    memcpy(buffer, shortPath, length + 1);
    return length;
}
