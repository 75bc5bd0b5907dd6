/*
 * Stand-in for the few functions of Windows' shell32, user32, kernel32 and comctl32 that the
 * Emulator Manager reaches under Mono, which cannot load those DLLs. build.sh compiles this one
 * file into libshell32.so, libuser32.so, libkernel32.so and libcomctl32.so, which Mono finds for
 * DllImport("shell32.dll") and the rest in the assembly's folder or on LD_LIBRARY_PATH.
 * Strings arrive as UTF-8. Icons are GDI+ bitmaps made through libgdiplus, which is what Mono's
 * Icon.FromHandle takes as an icon handle.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <string.h>
#include <sys/stat.h>

#define SHGFI_SMALLICON 0x1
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

static void *gdiplus(const char *name)
{
    static void *lib;
    if (!lib)
        lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
    return lib ? dlsym(lib, name) : NULL;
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
   With SHGFI_ICON a blank icon of 16 or 32 pixels comes back. */
intptr_t SHGetFileInfo(const char *path, int attributes, SHFILEINFO *info, int size, int flags)
{
    (void)path; (void)attributes; (void)size;
    info->iIcon = 0;
    if (flags & SHGFI_SYSICONINDEX)
        return 0;
    if (flags & SHGFI_ICON) {
        info->hIcon = blank_icon((flags & SHGFI_SMALLICON) ? 16 : 32);
        return info->hIcon != NULL;
    }
    return 0;
}

/* The cursor is a copy of the colour bitmap, which DestroyIcon disposes like an icon. */
void *CreateIconIndirect(ICONINFO *info)
{
    int (*clone)(void *, void **) = gdiplus("GdipCloneImage");
    void *copy = NULL;
    if (clone && info->hbmColor)
        clone(info->hbmColor, &copy);
    return copy;
}

int DestroyIcon(void *icon)
{
    int (*dispose)(void *) = gdiplus("GdipDisposeImage");
    return icon && dispose && dispose(icon) == 0;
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
