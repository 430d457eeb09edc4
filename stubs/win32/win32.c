/* Stand-in for the few kernel32, user32 and shell32 functions that MetaX calls (Windows DLLs
 * can't be had here). Mono maps those DLL names to this library through dllmap entries in
 * MetaX.exe.config. Debug output goes to the error stream, free disk space comes from statvfs,
 * the recycle bin is the desktop trash folder, a window is found and raised through Xlib. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>

void OutputDebugString(const char *s) { if (s) { fputs(s, stderr); fputc('\n', stderr); } }

int GetDiskFreeSpaceEx(const char *path, uint64_t *avail, uint64_t *total, uint64_t *freeb)
{
    struct statvfs v;
    if (!path || statvfs(path, &v) != 0) return 0;
    *avail = (uint64_t)v.f_bavail * v.f_frsize;
    *total = (uint64_t)v.f_blocks * v.f_frsize;
    *freeb = (uint64_t)v.f_bfree * v.f_frsize;
    return 1;
}

/* Xlib, declared here: only libX11.so.6 (which Mono's Windows Forms use) is needed. */
typedef unsigned long XID;
void *XOpenDisplay(const char *);
XID XDefaultRootWindow(void *);
int XQueryTree(void *, XID, XID *, XID *, XID **, unsigned *);
int XFetchName(void *, XID, char **);
int XFree(void *);
int XRaiseWindow(void *, XID);
int XFlush(void *);
static void *dpy;

/* The first window titled name among w's children, then among theirs (a window manager's frames). */
static XID find(XID w, const char *name, int depth)
{
    XID r, p, *kids = NULL, found = 0;
    unsigned n, i;
    char *t;
    if (!XQueryTree(dpy, w, &r, &p, &kids, &n)) return 0;
    for (i = 0; i < n && !found; i++)
        if (XFetchName(dpy, kids[i], &t)) { if (!strcmp(t, name)) found = kids[i]; XFree(t); }
    for (i = 0; i < n && !found && depth > 1; i++) found = find(kids[i], name, depth - 1);
    if (kids) XFree(kids);
    return found;
}

void *FindWindowA(const char *cls, const char *name)
{
    if (!name || (!dpy && !(dpy = XOpenDisplay(NULL)))) return NULL;
    return (void *)find(XDefaultRootWindow(dpy), name, 2);
}
int BringWindowToTop(void *h) { if (!dpy || !h) return 0; XRaiseWindow(dpy, (XID)h); XFlush(dpy); return 1; }

static void trash(char *buf, size_t n)
{
    const char *d = getenv("XDG_DATA_HOME"), *h = getenv("HOME");
    if (d && *d) snprintf(buf, n, "%s/Trash/files", d);
    else snprintf(buf, n, "%s/.local/share/Trash/files", h ? h : "");
}

typedef struct { uint32_t cbSize; int64_t i64Size; int64_t i64NumItems; } SHQUERYRBINFO;

int SHQueryRecycleBin(const char *root, SHQUERYRBINFO *info)
{
    char dir[4096], f[8192];
    struct dirent *e;
    struct stat st;
    DIR *d;
    trash(dir, sizeof dir);
    info->i64Size = info->i64NumItems = 0;
    if (!(d = opendir(dir))) return 0;
    while ((e = readdir(d)))
        if (strcmp(e->d_name, ".") && strcmp(e->d_name, "..")) {
            snprintf(f, sizeof f, "%s/%s", dir, e->d_name);
            info->i64NumItems++;
            if (stat(f, &st) == 0) info->i64Size += st.st_size;
        }
    closedir(d);
    return 0;
}
