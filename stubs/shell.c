/* Stand-in for shell32.dll and user32.dll as FolderBrowser.vb calls them: SHGetMalloc (a COM IMalloc
 * through a C vtable), SHGetSpecialFolderLocation, SHBrowseForFolder, SHGetPathFromIDList, and the
 * user32 calls made on the browse dialog (SendMessage with BFFM_SETSELECTIONA, SetWindowText) with
 * GetActiveWindow. No dialog is drawn: SHBrowseForFolder calls the caller's callback with
 * BFFM_INITIALIZED, then acts as if the user pressed OK on the folder selected by then (the root, or
 * the existing folder that the callback selected). An item id list here holds one item, the folder's
 * path; strings are UTF-8, as Mono marshals CharSet.Ansi. The desktop is ~/Desktop, or the home
 * folder where that is missing. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define SHELL_MAX_PATH 260
#define SHELL_E_NOINTERFACE ((int32_t)0x80004002)
#define SHELL_E_INVALIDARG ((int32_t)0x80070057)
#define SHELL_E_OUTOFMEMORY ((int32_t)0x8007000E)
#define SHELL_CSIDL_DESKTOP 0
#define SHELL_BFFM_INITIALIZED 1
#define SHELL_BFFM_SETSELECTIONA 1126 /* WM_USER + 102 */
#define SHELL_BLOCK_MAGIC 0x494d616c6c6f6321ULL

/* ---- IMalloc: each block carries a mark and its size in front of it ---- */

typedef struct shell_malloc shell_malloc;
struct shell_malloc_vtbl {
    int32_t (*QueryInterface)(shell_malloc *self, const unsigned char *iid, void **out);
    uint32_t (*AddRef)(shell_malloc *self);
    uint32_t (*Release)(shell_malloc *self);
    void *(*Alloc)(shell_malloc *self, int cb);
    void *(*Realloc)(shell_malloc *self, void *pv, int cb);
    void (*Free)(shell_malloc *self, void *pv);
    int (*GetSize)(shell_malloc *self, void *pv);
    int (*DidAlloc)(shell_malloc *self, void *pv);
    void (*HeapMinimize)(shell_malloc *self);
};
struct shell_malloc {
    const struct shell_malloc_vtbl *vtbl;
    uint32_t refs;
};
struct shell_block {
    uint64_t magic, size;
};

static int32_t shell_query(shell_malloc *self, const unsigned char *iid, void **out)
{
    /* IUnknown {00000000-...} and IMalloc {00000002-...}, both 0000-0000-C000-000000000046 */
    static const unsigned char tail[12] = { 0, 0, 0, 0, 0xC0, 0, 0, 0, 0, 0, 0, 0x46 };

    if (iid[1] == 0 && iid[2] == 0 && iid[3] == 0 && (iid[0] == 0 || iid[0] == 2)
        && memcmp(iid + 4, tail, 12) == 0) {
        *out = self;
        self->refs++;
        return 0;
    }
    *out = NULL;
    return SHELL_E_NOINTERFACE;
}

static uint32_t shell_addref(shell_malloc *self)
{
    return ++self->refs;
}

static uint32_t shell_release(shell_malloc *self)
{
    return self->refs > 1 ? --self->refs : 1; /* the allocator itself lives as long as the process */
}

static struct shell_block *shell_block_of(void *pv)
{
    struct shell_block *b = (struct shell_block *)pv - 1;
    return pv != NULL && b->magic == SHELL_BLOCK_MAGIC ? b : NULL;
}

static void *shell_alloc(shell_malloc *self, int cb)
{
    struct shell_block *b = cb >= 0 ? malloc(sizeof *b + cb) : NULL;
    (void)self;
    if (b == NULL)
        return NULL;
    b->magic = SHELL_BLOCK_MAGIC;
    b->size = cb;
    return b + 1;
}

static void shell_free(shell_malloc *self, void *pv)
{
    struct shell_block *b = shell_block_of(pv);
    (void)self;
    if (b != NULL) {
        b->magic = 0;
        free(b);
    }
}

static void *shell_realloc(shell_malloc *self, void *pv, int cb)
{
    struct shell_block *b = shell_block_of(pv), *nb;

    if (pv == NULL)
        return shell_alloc(self, cb);
    if (b == NULL || cb < 0)
        return NULL;
    if (cb == 0) {
        shell_free(self, pv);
        return NULL;
    }
    nb = realloc(b, sizeof *b + cb);
    if (nb == NULL)
        return NULL;
    nb->size = cb;
    return nb + 1;
}

static int shell_getsize(shell_malloc *self, void *pv)
{
    struct shell_block *b = shell_block_of(pv);
    (void)self;
    return b != NULL ? (int)b->size : -1;
}

static int shell_didalloc(shell_malloc *self, void *pv)
{
    (void)self;
    return pv == NULL ? -1 : shell_block_of(pv) != NULL;
}

static void shell_heapminimize(shell_malloc *self)
{
    (void)self;
}

static const struct shell_malloc_vtbl shell_malloc_vtbl = {
    shell_query, shell_addref, shell_release, shell_alloc, shell_realloc,
    shell_free, shell_getsize, shell_didalloc, shell_heapminimize
};
static shell_malloc shell_the_malloc = { &shell_malloc_vtbl, 1 };

int32_t SHGetMalloc(shell_malloc **ppMalloc)
{
    if (ppMalloc == NULL)
        return SHELL_E_INVALIDARG;
    shell_addref(&shell_the_malloc);
    *ppMalloc = &shell_the_malloc;
    return 0;
}

/* ---- item id lists: { cb, path with its NUL } then a zero cb ---- */

static void *shell_pidl(const char *path)
{
    size_t n = strlen(path) + 1;
    uint16_t cb = (uint16_t)(2 + n), end = 0;
    char *p;

    if (n > SHELL_MAX_PATH || (p = shell_alloc(&shell_the_malloc, cb + 2)) == NULL)
        return NULL;
    memcpy(p, &cb, 2);
    memcpy(p + 2, path, n);
    memcpy(p + cb, &end, 2);
    return p;
}

static const char *shell_pidl_path(const void *pidl)
{
    uint16_t cb;

    if (pidl == NULL)
        return NULL;
    memcpy(&cb, pidl, 2);
    return cb > 2 ? (const char *)pidl + 2 : NULL;
}

/* Copies an existing absolute folder's path ('\' taken as '/', no trailing '/') into out. */
static int shell_folder(const char *path, char out[SHELL_MAX_PATH])
{
    struct stat st;
    size_t n;
    char *c;

    if (path == NULL || (n = strlen(path)) == 0 || n >= SHELL_MAX_PATH)
        return 0;
    memcpy(out, path, n + 1);
    for (c = out; *c; c++)
        if (*c == '\\')
            *c = '/';
    while (n > 1 && out[n - 1] == '/')
        out[--n] = '\0';
    return out[0] == '/' && stat(out, &st) == 0 && S_ISDIR(st.st_mode);
}

int32_t SHGetSpecialFolderLocation(void *hwndOwner, int nFolder, void **ppidl)
{
    char desktop[SHELL_MAX_PATH], path[SHELL_MAX_PATH];
    const char *home = getenv("HOME");
    (void)hwndOwner;

    if (ppidl == NULL)
        return SHELL_E_INVALIDARG;
    *ppidl = NULL;
    if (nFolder != SHELL_CSIDL_DESKTOP || home == NULL)
        return SHELL_E_INVALIDARG;
    snprintf(desktop, sizeof desktop, "%s/Desktop", home);
    if (!shell_folder(desktop, path) && !shell_folder(home, path))
        return SHELL_E_INVALIDARG;
    *ppidl = shell_pidl(path);
    return *ppidl != NULL ? 0 : SHELL_E_OUTOFMEMORY;
}

int SHGetPathFromIDList(const void *pidl, char *pszPath)
{
    const char *path = shell_pidl_path(pidl);

    if (path == NULL || pszPath == NULL)
        return 0;
    strcpy(pszPath, path); /* at most SHELL_MAX_PATH bytes, as shell_pidl made it */
    return 1;
}

/* ---- the browse dialog ---- */

struct shell_browseinfo {
    void *owner;
    const void *root;
    char *display_name;
    const char *title;
    unsigned flags;
    int (*callback)(void *hwnd, int msg, int lParam, int lpData);
    intptr_t param;
    int image;
};
struct shell_dialog {
    char *caption;
    char selection[SHELL_MAX_PATH];
};
static struct shell_dialog *shell_active; /* the dialog while SHBrowseForFolder runs */

void *SHBrowseForFolder(struct shell_browseinfo *lpbi)
{
    struct shell_dialog dialog = { NULL, "" };
    const char *root, *name;
    void *pidl;

    if (lpbi == NULL || shell_active != NULL)
        return NULL;
    root = shell_pidl_path(lpbi->root);
    if (root == NULL && SHGetSpecialFolderLocation(NULL, SHELL_CSIDL_DESKTOP, (void **)&pidl) == 0) {
        snprintf(dialog.selection, sizeof dialog.selection, "%s", shell_pidl_path(pidl));
        shell_free(&shell_the_malloc, pidl);
    } else if (root != NULL) {
        snprintf(dialog.selection, sizeof dialog.selection, "%s", root);
    }
    shell_active = &dialog;
    if (lpbi->callback != NULL)
        lpbi->callback(&dialog, SHELL_BFFM_INITIALIZED, 0, (int)lpbi->param);
    shell_active = NULL;
    free(dialog.caption);
    if (dialog.selection[0] == '\0' || (pidl = shell_pidl(dialog.selection)) == NULL)
        return NULL;
    if (lpbi->display_name != NULL) {
        name = strrchr(dialog.selection, '/');
        snprintf(lpbi->display_name, SHELL_MAX_PATH, "%s", name != NULL && name[1] ? name + 1 : dialog.selection);
    }
    return pidl;
}

void *GetActiveWindow(void)
{
    return shell_active;
}

int SetWindowText(void *hWnd, const char *text)
{
    if (hWnd == NULL || hWnd != shell_active)
        return 0;
    free(shell_active->caption);
    shell_active->caption = strdup(text != NULL ? text : "");
    return 1;
}

/* BFFM_SETSELECTIONA: wParam nonzero gives a path in lParam, zero an item id list. A folder that
 * does not exist leaves the selection as it was. */
int SendMessage(void *hWnd, int msg, int wParam, intptr_t lParam)
{
    char path[SHELL_MAX_PATH];
    const char *given;

    if (hWnd == NULL || hWnd != shell_active || msg != SHELL_BFFM_SETSELECTIONA)
        return 0;
    given = wParam ? (const char *)lParam : shell_pidl_path((const void *)lParam);
    if (shell_folder(given, path))
        memcpy(shell_active->selection, path, sizeof path);
    return 0;
}
