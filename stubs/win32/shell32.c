/* Stand-in for Windows' shell32.dll: SHGetFileInfo as valtaNo's FileIcons declares it. Every file
 * gets a plain icon of the size asked for (SHGFI_SMALLICON 16, else 32 pixels), returned as an
 * HICON that Mono's Icon.FromHandle accepts: on Mono an HICON is a libgdiplus GpBitmap. */
#include <dlfcn.h>
#include <string.h>

#define SHGFI_ICON 0x100
#define SHGFI_SMALLICON 0x1

typedef struct {
    void *hIcon;
    int iIcon;
    int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

typedef int (*CreateBitmap)(int w, int h, int stride, int format, void *scan0, void **bitmap);
typedef int (*SetPixel)(void *bitmap, int x, int y, unsigned argb);

void *SHGetFileInfo(const char *path, unsigned attrs, SHFILEINFO *info, unsigned size, unsigned flags) {
    (void)attrs; (void)size;
    void *gdip = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (!gdip) gdip = dlopen("libgdiplus.so", RTLD_LAZY);
    if (!gdip || !info) return 0;
    CreateBitmap create = (CreateBitmap)dlsym(gdip, "GdipCreateBitmapFromScan0");
    SetPixel set = (SetPixel)dlsym(gdip, "GdipBitmapSetPixel");
    memset(info, 0, sizeof *info);
    const char *name = strrchr(path, '/');
    strncpy(info->szDisplayName, name ? name + 1 : path, sizeof info->szDisplayName - 1);
    if (!(flags & SHGFI_ICON) || !create || !set) return (void *)1;
    int px = (flags & SHGFI_SMALLICON) ? 16 : 32;
    void *bmp = 0;
    if (create(px, px, 0, 0x26200A /* 32bpp ARGB */, 0, &bmp) != 0) return 0;
    for (int y = 1; y < px - 1; y++)               /* a white sheet with a grey edge */
        for (int x = 2; x < px - 2; x++)
            set(bmp, x, y, (y == 1 || y == px - 2 || x == 2 || x == px - 3) ? 0xFF808080 : 0xFFFFFFFF);
    info->hIcon = bmp;
    return (void *)1;
}
