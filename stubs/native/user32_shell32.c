/*
 * Stand-in for user32.dll and shell32.dll.
 *
 * MailMgr is a Windows program and calls these DLLs directly.  There is no
 * Windows here (it runs under Mono on Linux), so this file provides the entry
 * points the program imports, with Windows-compatible signatures and results.
 * MailMgr.exe.config maps "user32.dll" and "shell32.dll" to libmailmgrwin.so.
 *
 * user32 (callers: AwControlUtility.vb, AwListViewSort.vb, AwFolderDialog.vb,
 *   and DestroyIcon for AwIcon.vb and FormDlgAbout.vb)
 *   The window handles the program has are those of Mono's own managed
 *   controls, which no native code can reach, so SendMessage answers as a
 *   harmless stand-in: EM_GETSCROLLPOS reports 0,0, EM_SETSCROLLPOS succeeds,
 *   LVM_GETHEADER gives a stand-in header "window" that remembers the format
 *   (sort arrow) flags set through HDM_SETITEM and reports them through
 *   HDM_GETITEM (an item never set is left as the caller passed it).
 *   SHBrowseForFolder's dialog is a stand-in window as well: SetWindowText
 *   sets its title, BFFM_SETSELECTIONA its current selection, and it is the
 *   active window (GetActiveWindow) while it is open.
 *
 * shell32 (callers: AwIcon.vb, FormDlgAbout.vb, AwFolderDialog.vb)
 *   SHGetFileInfo: SHGFI_ICON gives a blank placeholder icon.  On Mono an
 *     HICON is a GDI+ image: Icon.FromHandle(h) clones h with libgdiplus'
 *     GdipCreateBitmapFromHICON, so the icon is a transparent 32bppARGB
 *     GpBitmap (16x16 with SHGFI_SMALLICON, else 32x32) made with libgdiplus
 *     (dlopen'ed: it is the library Mono's System.Drawing already uses).
 *     Each call makes a new one; DestroyIcon (user32) frees it, as the
 *     callers do once FromHandle has cloned it.
 *   Item ID lists (pidls) are real ITEMIDLIST shapes: the empty list (the
 *     desktop, namespace root) or one SHITEMID holding an absolute path, or
 *     "::{CLSID}" for a virtual folder (no file-system path), then a 0 USHORT.
 *     They are allocated by the shell allocator, which like the COM task
 *     allocator under Mono (Marshal.AllocCoTaskMem) is libc malloc.
 *   SHGetMalloc hands out that allocator as a COM IMalloc object.
 *   SHBrowseForFolder has no dialog to show: it calls the callback with
 *     BFFM_INITIALIZED as Windows does, then "the user" picks the folder named
 *     by the environment variable MAILMGR_BROWSE_FOLDER; unset or empty means
 *     Cancel (NULL).  A folder that is not an existing directory (or lies
 *     outside pidlRoot) could not be picked in the real dialog: Cancel too.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <limits.h>
#include <malloc.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

typedef void *HWND;
typedef intptr_t LRESULT;
typedef int32_t HRESULT;

#define S_OK          ((HRESULT)0)
#define E_NOINTERFACE ((HRESULT)0x80004002)
#define E_POINTER     ((HRESULT)0x80004003)
#define E_FAIL        ((HRESULT)0x80004005)
#define E_INVALIDARG  ((HRESULT)0x80070057)

#define WIN_MAX_PATH 260

/* ------------------------------------------------------------------------ */
/* Stand-in windows                                                          */
/* ------------------------------------------------------------------------ */

#define WM_USER            0x0400
#define EM_GETSCROLLPOS    (WM_USER + 221)
#define EM_SETSCROLLPOS    (WM_USER + 222)
#define BFFM_INITIALIZED   1
#define BFFM_SETSELECTIONA (WM_USER + 102)
#define LVM_GETHEADER      (0x1000 + 31)
#define HDM_GETITEMA       (0x1200 + 3)
#define HDM_SETITEMA       (0x1200 + 4)
#define HDI_FORMAT         0x0004

/* The browse dialog while SHBrowseForFolder runs; its HWND is &browse_dialog. */
static struct {
    int open;
    char title[256];
    char selection[PATH_MAX];
} browse_dialog;

/* A list view's header control.  HDM items remember their format flags. */
#define HEADER_SLOTS 16
#define HEADER_ITEMS 64
static struct header_window {
    HWND list_view;
    int fmt[HEADER_ITEMS];
    unsigned char fmt_known[HEADER_ITEMS];
} headers[HEADER_SLOTS];
static int header_next;

/* Texts given to SetWindowText for Mono's windows (they cannot be shown). */
#define TEXT_SLOTS 16
static struct {
    HWND hwnd;
    char text[256];
} window_texts[TEXT_SLOTS];
static int text_next;

/* The leading members of HDITEMA the callers marshal (mask..lParam). */
typedef struct {
    int32_t mask;
    int32_t cxy;
    char *pszText;
    void *hbm;
    int32_t cchTextMax;
    int32_t fmt;
    intptr_t lParam;
} HDITEMA_head;

typedef struct {
    int32_t x, y;
} POINT;

static struct header_window *as_header(HWND h)
{
    uintptr_t p = (uintptr_t)h, b = (uintptr_t)headers;
    if (p < b || p >= b + sizeof headers || (p - b) % sizeof headers[0] != 0)
        return NULL;
    return (struct header_window *)h;
}

static struct header_window *header_of(HWND list_view)
{
    struct header_window *hw;
    int i;
    for (i = 0; i < HEADER_SLOTS; i++)
        if (headers[i].list_view == list_view)
            return &headers[i];
    /* a new list view takes the oldest slot */
    hw = &headers[header_next];
    header_next = (header_next + 1) % HEADER_SLOTS;
    memset(hw, 0, sizeof *hw);
    hw->list_view = list_view;
    return hw;
}

static void copy_str(char *dst, size_t size, const char *src)
{
    size_t n = strlen(src);
    if (n >= size)
        n = size - 1;
    memcpy(dst, src, n);
    dst[n] = '\0';
}

static const char *pidl_text(const void *pidl);
static void desktop_path(char *out, size_t size);

/* wParam is an Int32 at every call site: only its low 32 bits are meaningful. */
LRESULT SendMessage(HWND hWnd, uint32_t Msg, uintptr_t wParam, intptr_t lParam)
{
    struct header_window *hw;
    int index = (int32_t)(uint32_t)wParam;

    if (!hWnd)
        return 0;

    if (hWnd == (HWND)&browse_dialog) {
        if (Msg == BFFM_SETSELECTIONA && browse_dialog.open && lParam) {
            if (index != 0) { /* lParam is a path */
                char *p;
                copy_str(browse_dialog.selection, sizeof browse_dialog.selection, (const char *)lParam);
                for (p = browse_dialog.selection; *p; p++)
                    if (*p == '\\')
                        *p = '/';
            } else { /* lParam is a pidl */
                const char *t = pidl_text((const void *)lParam);
                if (t)
                    copy_str(browse_dialog.selection, sizeof browse_dialog.selection, t);
                else
                    desktop_path(browse_dialog.selection, sizeof browse_dialog.selection);
            }
        }
        return 0;
    }

    if ((hw = as_header(hWnd)) != NULL) {
        HDITEMA_head *hdi = (HDITEMA_head *)lParam;
        if (Msg != HDM_GETITEMA && Msg != HDM_SETITEMA)
            return 0;
        if (!hdi || index < 0)
            return 0; /* FALSE, as Windows for a bad item */
        if (index < HEADER_ITEMS && (hdi->mask & HDI_FORMAT)) {
            if (Msg == HDM_SETITEMA) {
                hw->fmt[index] = hdi->fmt;
                hw->fmt_known[index] = 1;
            } else if (hw->fmt_known[index]) {
                hdi->fmt = hw->fmt[index];
            }
        }
        return 1; /* TRUE */
    }

    /* One of Mono's own windows */
    switch (Msg) {
    case EM_GETSCROLLPOS:
        if (lParam) {
            ((POINT *)lParam)->x = 0;
            ((POINT *)lParam)->y = 0;
        }
        return 1;
    case EM_SETSCROLLPOS:
        return 1;
    case LVM_GETHEADER:
        return (LRESULT)header_of(hWnd);
    default:
        return 0;
    }
}

HWND GetActiveWindow(void)
{
    /* the modal browse dialog is the active window while it is open; no other
       window belongs to this stand-in */
    return browse_dialog.open ? (HWND)&browse_dialog : NULL;
}

int SetWindowText(HWND hWnd, const char *lpString)
{
    int i;
    if (!hWnd)
        return 0;
    if (!lpString)
        lpString = "";
    if (hWnd == (HWND)&browse_dialog) {
        copy_str(browse_dialog.title, sizeof browse_dialog.title, lpString);
        return 1;
    }
    for (i = 0; i < TEXT_SLOTS; i++)
        if (window_texts[i].hwnd == hWnd)
            break;
    if (i == TEXT_SLOTS) {
        i = text_next;
        text_next = (text_next + 1) % TEXT_SLOTS;
        window_texts[i].hwnd = hWnd;
    }
    copy_str(window_texts[i].text, sizeof window_texts[i].text, lpString);
    return 1;
}

/* ------------------------------------------------------------------------ */
/* Shell allocator: IMalloc                                                  */
/* ------------------------------------------------------------------------ */

typedef struct {
    uint32_t Data1;
    uint16_t Data2, Data3;
    uint8_t Data4[8];
} GUID;

static const GUID IID_IUnknown = {0x00000000, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IMalloc = {0x00000002, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};

typedef struct ShellMalloc ShellMalloc;
typedef struct {
    HRESULT (*QueryInterface)(ShellMalloc *self, const GUID *riid, void **ppv);
    uint32_t (*AddRef)(ShellMalloc *self);
    uint32_t (*Release)(ShellMalloc *self);
    void *(*Alloc)(ShellMalloc *self, size_t cb);
    void *(*Realloc)(ShellMalloc *self, void *pv, size_t cb);
    void (*Free)(ShellMalloc *self, void *pv);
    size_t (*GetSize)(ShellMalloc *self, void *pv);
    int (*DidAlloc)(ShellMalloc *self, void *pv);
    void (*HeapMinimize)(ShellMalloc *self);
} IMallocVtbl;
struct ShellMalloc {
    const IMallocVtbl *lpVtbl;
    int refs;
};

static uint32_t sm_AddRef(ShellMalloc *self)
{
    return (uint32_t)__sync_add_and_fetch(&self->refs, 1);
}

/* The shell allocator is static, as on Windows: it is never destroyed. */
static uint32_t sm_Release(ShellMalloc *self)
{
    int r = __sync_sub_and_fetch(&self->refs, 1);
    if (r < 1) {
        __sync_add_and_fetch(&self->refs, 1);
        r = 1;
    }
    return (uint32_t)r;
}

static HRESULT sm_QueryInterface(ShellMalloc *self, const GUID *riid, void **ppv)
{
    if (!ppv)
        return E_POINTER;
    if (riid && (!memcmp(riid, &IID_IUnknown, sizeof(GUID)) || !memcmp(riid, &IID_IMalloc, sizeof(GUID)))) {
        *ppv = self;
        sm_AddRef(self);
        return S_OK;
    }
    *ppv = NULL;
    return E_NOINTERFACE;
}

/* The managed IMalloc declares the sizes as Int32: use the low 32 bits only. */
static void *sm_Alloc(ShellMalloc *self, size_t cb)
{
    (void)self;
    return malloc((uint32_t)cb);
}

static void *sm_Realloc(ShellMalloc *self, void *pv, size_t cb)
{
    (void)self;
    if (pv && (uint32_t)cb == 0) { /* IMalloc: frees and returns NULL */
        free(pv);
        return NULL;
    }
    return realloc(pv, (uint32_t)cb);
}

static void sm_Free(ShellMalloc *self, void *pv)
{
    (void)self;
    free(pv);
}

static size_t sm_GetSize(ShellMalloc *self, void *pv)
{
    (void)self;
    return pv ? malloc_usable_size(pv) : (size_t)-1;
}

static int sm_DidAlloc(ShellMalloc *self, void *pv)
{
    (void)self;
    return pv ? -1 : 0; /* -1: cannot tell (libc heap) */
}

static void sm_HeapMinimize(ShellMalloc *self)
{
    (void)self;
    malloc_trim(0);
}

static const IMallocVtbl shell_malloc_vtbl = {
    sm_QueryInterface, sm_AddRef, sm_Release, sm_Alloc, sm_Realloc,
    sm_Free, sm_GetSize, sm_DidAlloc, sm_HeapMinimize,
};
static ShellMalloc shell_malloc = {&shell_malloc_vtbl, 1};

HRESULT SHGetMalloc(void **ppMalloc)
{
    if (!ppMalloc)
        return E_INVALIDARG;
    sm_AddRef(&shell_malloc);
    *ppMalloc = &shell_malloc;
    return S_OK;
}

/* ------------------------------------------------------------------------ */
/* Item ID lists                                                             */
/* ------------------------------------------------------------------------ */

/* NULL text: the empty list (desktop).  Else one SHITEMID {cb, text, NUL}. */
static void *pidl_make(const char *text)
{
    size_t n = text ? strlen(text) + 1 : 0;
    size_t item = n ? n + 2 : 0;
    unsigned char *p;
    uint16_t cb = (uint16_t)item;
    if (item > 0xFFFF)
        return NULL;
    p = malloc(item + 2);
    if (!p)
        return NULL;
    if (item) {
        memcpy(p, &cb, 2);
        memcpy(p + 2, text, n);
    }
    memset(p + item, 0, 2);
    return p;
}

/* The text of the first SHITEMID, or NULL for the empty list (desktop). */
static const char *pidl_text(const void *pidl)
{
    uint16_t cb;
    memcpy(&cb, pidl, 2);
    return cb > 2 ? (const char *)pidl + 2 : NULL;
}

static int is_dir(const char *path)
{
    struct stat st;
    return stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

static void home_path(char *out, size_t size)
{
    const char *home = getenv("HOME");
    copy_str(out, size, home && *home ? home : "/");
}

/* The desktop directory: ~/Desktop, or the home folder when there is none. */
static void desktop_path(char *out, size_t size)
{
    char p[PATH_MAX];
    home_path(out, size);
    snprintf(p, sizeof p, "%s/Desktop", out);
    if (is_dir(p))
        copy_str(out, size, p);
}

/* CSIDL values of Telsano.IO.AwFolderId */
HRESULT SHGetSpecialFolderLocation(HWND hwndOwner, int nFolder, void **ppidl)
{
    char path[PATH_MAX];
    const char *text = NULL, *sub = NULL;
    (void)hwndOwner;
    if (!ppidl)
        return E_INVALIDARG;
    *ppidl = NULL;
    switch (nFolder) {
    case 0: /* CSIDL_DESKTOP: the namespace root, the empty list */
        *ppidl = pidl_make(NULL);
        return *ppidl ? S_OK : E_FAIL;
    case 4:  text = "::{2227A280-3AEA-1069-A2DE-08002B30309D}"; break; /* Printers */
    case 17: text = "::{20D04FE0-3AEA-1069-A2D8-08002B30309D}"; break; /* My Computer */
    case 18: text = "::{208D2C60-3AEA-1069-A2D7-08002B30309D}"; break; /* Network */
    case 49: text = "::{7007ACC7-3202-11D1-AAD2-00805FC1270E}"; break; /* Connections */
    case 5:  sub = ""; break;          /* CSIDL_PERSONAL: the home folder, as in Mono */
    case 21: sub = "/Templates"; break; /* CSIDL_TEMPLATES */
    case 39: sub = "/Pictures"; break;  /* CSIDL_MYPICTURES */
    case 6: case 8: case 9: case 11:    /* Favorites, Recent, SendTo, Start Menu */
        return E_FAIL;                  /* no such folders on this system */
    default:
        return E_INVALIDARG;
    }
    if (sub) {
        home_path(path, sizeof path - 16);
        strcat(path, sub);
        if (!is_dir(path))
            return E_FAIL;
        text = path;
    }
    *ppidl = pidl_make(text);
    return *ppidl ? S_OK : E_FAIL;
}

int SHGetPathFromIDList(const void *pidl, char *pszPath)
{
    const char *text;
    char desk[PATH_MAX];
    if (!pszPath)
        return 0;
    pszPath[0] = '\0';
    if (!pidl)
        return 0;
    text = pidl_text(pidl);
    if (!text) {
        desktop_path(desk, sizeof desk);
        text = desk;
    }
    if (text[0] == ':' && text[1] == ':')
        return 0; /* virtual folder: no file-system path */
    if (strlen(text) >= WIN_MAX_PATH)
        return 0; /* the caller's buffer is MAX_PATH */
    strcpy(pszPath, text);
    return 1;
}

typedef int (*BFFCALLBACK)(HWND hwnd, uint32_t uMsg, intptr_t lParam, intptr_t lpData);
typedef struct {
    HWND hwndOwner;
    const void *pidlRoot;
    char *pszDisplayName;
    const char *lpszTitle;
    uint32_t ulFlags;
    BFFCALLBACK lpfn;
    intptr_t lParam;
    int32_t iImage;
} BROWSEINFOA;

/* The folder "the user picks": MAILMGR_BROWSE_FOLDER, made absolute, checked. */
static int browse_choice(const char *root, char *out, size_t size)
{
    const char *env = getenv("MAILMGR_BROWSE_FOLDER");
    char buf[PATH_MAX];
    size_t n;
    char *p;
    if (!env || !*env)
        return 0; /* Cancel */
    if (env[0] == '/' || env[0] == '\\') {
        copy_str(buf, sizeof buf, env);
    } else {
        if (!getcwd(buf, sizeof buf))
            return 0;
        if (strlen(buf) + 1 + strlen(env) >= sizeof buf)
            return 0;
        strcat(buf, "/");
        strcat(buf, env);
    }
    for (p = buf; *p; p++)
        if (*p == '\\')
            *p = '/';
    n = strlen(buf);
    while (n > 1 && buf[n - 1] == '/')
        buf[--n] = '\0';
    if (!is_dir(buf)) {
        fprintf(stderr, "SHBrowseForFolder stand-in: MAILMGR_BROWSE_FOLDER=%s is not a directory: Cancel\n", env);
        return 0;
    }
    if (root && !(root[0] == ':' && root[1] == ':') && strcmp(root, "/") != 0) {
        size_t rn = strlen(root);
        if (strncmp(buf, root, rn) != 0 || (buf[rn] != '\0' && buf[rn] != '/')) {
            fprintf(stderr, "SHBrowseForFolder stand-in: %s is outside the root %s: Cancel\n", buf, root);
            return 0;
        }
    }
    if (n >= WIN_MAX_PATH || n >= size)
        return 0; /* no MAX_PATH path for it */
    strcpy(out, buf);
    return 1;
}

void *SHBrowseForFolder(BROWSEINFOA *lpbi)
{
    const char *root;
    char chosen[PATH_MAX];
    void *pidl = NULL;

    if (!lpbi || browse_dialog.open)
        return NULL;
    root = lpbi->pidlRoot ? pidl_text(lpbi->pidlRoot) : NULL;

    memset(&browse_dialog, 0, sizeof browse_dialog);
    browse_dialog.open = 1;
    strcpy(browse_dialog.title, "Browse For Folder");
    if (root)
        copy_str(browse_dialog.selection, sizeof browse_dialog.selection, root);
    else
        desktop_path(browse_dialog.selection, sizeof browse_dialog.selection);

    if (lpbi->lpfn)
        lpbi->lpfn((HWND)&browse_dialog, BFFM_INITIALIZED, 0, lpbi->lParam);

    if (browse_choice(root, chosen, sizeof chosen)) {
        pidl = pidl_make(chosen);
        if (pidl) {
            if (lpbi->pszDisplayName) {
                const char *base = strrchr(chosen, '/');
                base = (base && base[1]) ? base + 1 : chosen;
                copy_str(lpbi->pszDisplayName, WIN_MAX_PATH, base);
            }
            lpbi->iImage = 0;
        }
    }
    browse_dialog.open = 0;
    return pidl;
}

/* ------------------------------------------------------------------------ */
/* SHGetFileInfo                                                             */
/* ------------------------------------------------------------------------ */

#define SHGFI_SMALLICON         0x0001
#define SHGFI_USEFILEATTRIBUTES 0x0010
#define SHGFI_ICON              0x0100

typedef struct {
    void *hIcon;
    int32_t iIcon;
    uint32_t dwAttributes;
    char szDisplayName[WIN_MAX_PATH];
    char szTypeName[80];
} SHFILEINFOA;

typedef struct {
    uint32_t GdiplusVersion;
    void *DebugEventCallback;
    int32_t SuppressBackgroundThread;
    int32_t SuppressExternalCodecs;
} GdiplusStartupInput;

#define GDIP_OK 0
#define GDIP_NOT_INITIALIZED 18
#define PIXEL_FORMAT_32BPP_ARGB 0x26200A

static pthread_mutex_t icon_lock = PTHREAD_MUTEX_INITIALIZER;
static void *gdiplus;

/* A new blank icon for each call; its owner frees it with DestroyIcon. */
static void *placeholder_icon(int small)
{
    typedef int (*create_fn)(int, int, int, int, unsigned char *, void **);
    typedef int (*startup_fn)(uintptr_t *, const GdiplusStartupInput *, void *);
    void *bmp = NULL;

    pthread_mutex_lock(&icon_lock);
    if (!gdiplus)
        gdiplus = dlopen("libgdiplus.so.0", RTLD_NOW);
    if (!gdiplus)
        gdiplus = dlopen("libgdiplus.so", RTLD_NOW);
    if (gdiplus) {
        create_fn create = (create_fn)dlsym(gdiplus, "GdipCreateBitmapFromScan0");
        startup_fn startup = (startup_fn)dlsym(gdiplus, "GdiplusStartup");
        int size = small ? 16 : 32;
        if (create) {
            /* scan0 NULL: libgdiplus allocates the (zeroed, transparent) pixels */
            int st = create(size, size, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &bmp);
            if (st == GDIP_NOT_INITIALIZED && startup) {
                GdiplusStartupInput in = {1, NULL, 0, 0};
                uintptr_t token = 0;
                void *out[2] = {NULL, NULL};
                if (startup(&token, &in, out) == GDIP_OK)
                    st = create(size, size, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &bmp);
            }
            if (st != GDIP_OK)
                bmp = NULL;
        }
    }
    pthread_mutex_unlock(&icon_lock);
    if (!bmp)
        fprintf(stderr, "SHGetFileInfo stand-in: cannot make an icon with libgdiplus\n");
    return bmp;
}

/* user32 DestroyIcon: frees an icon that SHGetFileInfo handed out. */
int DestroyIcon(void *hIcon)
{
    typedef int (*dispose_fn)(void *);
    dispose_fn dispose = gdiplus ? (dispose_fn)dlsym(gdiplus, "GdipDisposeImage") : NULL;
    return hIcon && dispose && dispose(hIcon) == GDIP_OK;
}

uintptr_t SHGetFileInfo(const char *pszPath, uint32_t dwFileAttributes, SHFILEINFOA *psfi,
                        uint32_t cbFileInfo, uint32_t uFlags)
{
    (void)dwFileAttributes;
    if (!pszPath)
        return 0;
    if (!(uFlags & SHGFI_USEFILEATTRIBUTES)) {
        struct stat st;
        char *p, *path = strdup(pszPath);
        int exists;
        if (!path)
            return 0;
        for (p = path; *p; p++)
            if (*p == '\\')
                *p = '/';
        exists = stat(path, &st) == 0;
        free(path);
        if (!exists)
            return 0;
    }
    if (uFlags & SHGFI_ICON) {
        void *icon;
        if (!psfi || cbFileInfo < sizeof(void *) + sizeof(int32_t))
            return 0;
        icon = placeholder_icon((uFlags & SHGFI_SMALLICON) != 0);
        if (!icon)
            return 0;
        psfi->hIcon = icon;
        psfi->iIcon = 0;
    }
    return 1;
}
