/* Stands in for the Windows functions that the shell interop (Win32.dll, NativeMethods) and the
   shell driver call, which user32, shell32, ole32 and gdi32 hold on Windows: a popup menu kept in
   memory, the CF_HDROP file list (a DROPFILES block), the release of an HGLOBAL storage medium and
   the deletion of a menu bitmap. Built as bin/libShellWin32.so; Win32.dll.config and
   ShellDriver.exe.config map the DLLs to it. */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>

typedef uint16_t WCHAR;

typedef struct {
    uint32_t cbSize, fMask, fType, fState, wID;
    void *hSubMenu, *hbmpChecked, *hbmpUnchecked;
    uintptr_t dwItemData;
    WCHAR *dwTypeData;
    uint32_t cch;
    void *hbmpItem;
} MENUITEMINFOW;

typedef struct { uint32_t wID; WCHAR *text; } ITEM;
typedef struct { int count; ITEM items[128]; } MENU;

typedef struct { uint32_t pFiles; int32_t x, y; int32_t fNC, fWide; } DROPFILES;
typedef struct { uint32_t tymed; void *hGlobal; void *pUnkForRelease; } STGMEDIUM;

#define MIIM_ID 0x2
#define MIIM_TYPE 0x10
#define MIIM_STRING 0x40
#define MFT_SEPARATOR 0x800
#define TYMED_HGLOBAL 1

static size_t wlen(const WCHAR *s) { size_t n = 0; while (s[n]) n++; return n; }

static WCHAR *wdup(const WCHAR *s)
{
    size_t n = wlen(s);
    WCHAR *d = malloc((n + 1) * sizeof(WCHAR));
    for (size_t i = 0; i <= n; i++) d[i] = s[i];
    return d;
}

/* Copies s into buf (cch characters with the null) and returns the characters copied. */
static uint32_t wcopy(const WCHAR *s, WCHAR *buf, uint32_t cch)
{
    uint32_t n = 0;
    if (cch == 0) return 0;
    while (s[n] && n < cch - 1) { buf[n] = s[n]; n++; }
    buf[n] = 0;
    return n;
}

void *CreatePopupMenu(void) { return calloc(1, sizeof(MENU)); }

int GetMenuItemCount(MENU *menu) { return menu->count; }

uint32_t GetMenuItemID(MENU *menu, int pos) { return menu->items[pos].wID; }

/* The item's text by position; 0 for a separator. */
int GetMenuStringW(MENU *menu, uint32_t pos, WCHAR *buf, int cch, uint32_t flags)
{
    const WCHAR *text = menu->items[pos].text;
    return text ? (int)wcopy(text, buf, (uint32_t)cch) : 0;
}

/* Inserts the item before position pos (or at the end), taking the fields fMask names. */
int InsertMenuItemW(MENU *menu, uint32_t pos, int byPosition, const MENUITEMINFOW *mii)
{
    ITEM item = { 0, 0 };
    if (menu->count == 128) return 0;
    if (mii->fMask & MIIM_ID) item.wID = mii->wID;
    if (((mii->fMask & MIIM_TYPE) && !(mii->fType & MFT_SEPARATOR)) || (mii->fMask & MIIM_STRING))
        item.text = wdup(mii->dwTypeData);
    if (pos > (uint32_t)menu->count) pos = menu->count;
    for (int i = menu->count; i > (int)pos; i--) menu->items[i] = menu->items[i - 1];
    menu->items[pos] = item;
    menu->count++;
    return 1;
}

/* With iFile 0xFFFFFFFF the number of files; else file iFile's length, copied into buf if given. */
uint32_t DragQueryFileW(DROPFILES *drop, uint32_t iFile, WCHAR *buf, uint32_t cch)
{
    const WCHAR *file = (const WCHAR *)((const char *)drop + drop->pFiles);
    uint32_t i = 0;
    for (; *file; file += wlen(file) + 1, i++)
        if (i == iFile) return buf ? wcopy(file, buf, cch) : (uint32_t)wlen(file);
    return iFile == 0xFFFFFFFFu ? i : 0;
}

void ReleaseStgMedium(STGMEDIUM *medium)
{
    if (medium->tymed == TYMED_HGLOBAL && medium->pUnkForRelease == NULL) free(medium->hGlobal);
    medium->hGlobal = NULL;
}

/* Under Mono, Bitmap.GetHbitmap hands out a copy of the image made by libgdiplus: deleting the
   bitmap disposes that copy. */
int DeleteObject(void *object)
{
    static int (*dispose)(void *);
    if (!dispose) dispose = (int (*)(void *))dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "GdipDisposeImage");
    return dispose(object) == 0;
}
