/* Stand-in for the few kernel32, user32 and shell32 functions that MetaX calls (Windows DLLs
 * can't be had here). Mono maps those DLL names to this library through dllmap entries in
 * MetaX.exe.config. Debug output goes to the error stream, free disk space comes from statvfs,
 * the recycle bin is the desktop trash folder; there are no other windows to find. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <unistd.h>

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

void *FindWindowA(const char *cls, const char *name) { return NULL; }
int SetForegroundWindow(void *h) { return 0; }
void *GetForegroundWindow(void) { return NULL; }
int BringWindowToTop(void *h) { return 0; }
long GetWindowTextA(void *h, char *s, long n) { return 0; }
void *GetParent(void *h) { return NULL; }
void *GetWindow(void *h, long cmd) { return NULL; }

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

int SHEmptyRecycleBinA(void *hwnd, const char *root, int flags)
{
    char dir[4096], f[8192];
    struct dirent *e;
    DIR *d;
    trash(dir, sizeof dir);
    if (!(d = opendir(dir))) return 0;
    while ((e = readdir(d)))
        if (strcmp(e->d_name, ".") && strcmp(e->d_name, "..")) {
            snprintf(f, sizeof f, "%s/%s", dir, e->d_name);
            unlink(f);
        }
    closedir(d);
    return 0;
}

long SHUpdateRecycleBinIcon(void) { return 0; }
