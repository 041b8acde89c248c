/*
 * Stand-in for Mono's MONO_IOMAP, which this Mono (6.8) no longer honours: written for this project
 * so that the parts' Windows paths (`AppPath & "\Dlls\NorriVo.dll"`) reach their files on Linux.
 * Preloaded into the program (LD_PRELOAD=.../libiomap.so), it takes each path handed to the C
 * library's file calls and, where it holds a backslash, turns the backslashes into '/' and matches
 * each part of the path that doesn't exist as written against the folder's entries without regard
 * to letter case, as Windows does. Paths without a backslash pass unchanged, but where MONO_IOMAP is
 * set (Mono has then made the backslashes '/' itself), whose parts are matched the same way.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <unistd.h>
#include <utime.h>

#define REAL(name) static __typeof__(name) *real_##name; if (!real_##name) real_##name = dlsym(RTLD_NEXT, #name)

/* The path as Linux names it: backslashes turned into '/', each missing part matched without case */
static const char *map(const char *path, char *buf)
{
    static int (*real_lstat)(const char *, struct stat *);
    static DIR *(*real_opendir)(const char *);
    /* With MONO_IOMAP set, Mono has already turned a path's backslashes into '/': its letter case is
       still matched */
    if (!path || (!strchr(path, '\\') && !getenv("MONO_IOMAP")) || strlen(path) >= PATH_MAX) return path;
    if (!real_lstat) real_lstat = dlsym(RTLD_NEXT, "lstat");
    if (!real_opendir) real_opendir = dlsym(RTLD_NEXT, "opendir");
    strcpy(buf, path);
    for (char *p = buf; *p; p++) if (*p == '\\') *p = '/';
    struct stat st;
    if (real_lstat(buf, &st) == 0) return buf;
    /* match each part from the first that is missing */
    char *part = buf + (buf[0] == '/');
    while (*part) {
        char *end = strchr(part, '/');
        if (end) *end = 0;
        if (*part && real_lstat(buf, &st) != 0) {
            /* the folder that holds this part: "." , "/" or the path before it */
            char *slash = part > buf ? part - 1 : NULL;
            if (slash) *slash = 0;
            DIR *dir = real_opendir(!slash ? "." : (slash == buf ? "/" : buf));
            if (slash) *slash = '/';
            if (dir) {
                struct dirent *e;
                while ((e = readdir(dir))) if (strcasecmp(e->d_name, part) == 0) { memcpy(part, e->d_name, strlen(part)); break; }
                closedir(dir);
            }
        }
        if (!end) break;
        *end = '/';
        part = end + 1;
    }
    return buf;
}

#define PATH1(ret, name, params, args) \
    ret name params { char b[PATH_MAX]; REAL(name); path = map(path, b); return real_##name args; }

PATH1(int, stat, (const char *path, struct stat *st), (path, st))
PATH1(int, lstat, (const char *path, struct stat *st), (path, st))
PATH1(int, stat64, (const char *path, struct stat64 *st), (path, st))
PATH1(int, lstat64, (const char *path, struct stat64 *st), (path, st))
PATH1(int, access, (const char *path, int mode), (path, mode))
PATH1(int, euidaccess, (const char *path, int mode), (path, mode))
PATH1(DIR *, opendir, (const char *path), (path))
PATH1(int, mkdir, (const char *path, mode_t mode), (path, mode))
PATH1(int, rmdir, (const char *path), (path))
PATH1(int, unlink, (const char *path), (path))
PATH1(int, chdir, (const char *path), (path))
PATH1(int, chmod, (const char *path, mode_t mode), (path, mode))
PATH1(int, truncate, (const char *path, off_t len), (path, len))
PATH1(int, utime, (const char *path, const struct utimbuf *t), (path, t))
PATH1(int, utimes, (const char *path, const struct timeval t[2]), (path, t))
PATH1(char *, realpath, (const char *path, char *resolved), (path, resolved))
PATH1(ssize_t, readlink, (const char *path, char *out, size_t len), (path, out, len))
PATH1(FILE *, fopen, (const char *path, const char *mode), (path, mode))
PATH1(FILE *, fopen64, (const char *path, const char *mode), (path, mode))
PATH1(int, creat, (const char *path, mode_t mode), (path, mode))
PATH1(int, fstatat, (int fd, const char *path, struct stat *st, int flags), (fd, path, st, flags))
PATH1(int, fstatat64, (int fd, const char *path, struct stat64 *st, int flags), (fd, path, st, flags))
PATH1(int, faccessat, (int fd, const char *path, int mode, int flags), (fd, path, mode, flags))
PATH1(int, utimensat, (int fd, const char *path, const struct timespec t[2], int flags), (fd, path, t, flags))

int __xstat(int ver, const char *path, struct stat *st) { char b[PATH_MAX]; REAL(__xstat); return real___xstat(ver, map(path, b), st); }
int __lxstat(int ver, const char *path, struct stat *st) { char b[PATH_MAX]; REAL(__lxstat); return real___lxstat(ver, map(path, b), st); }
int __xstat64(int ver, const char *path, struct stat64 *st) { char b[PATH_MAX]; REAL(__xstat64); return real___xstat64(ver, map(path, b), st); }
int __lxstat64(int ver, const char *path, struct stat64 *st) { char b[PATH_MAX]; REAL(__lxstat64); return real___lxstat64(ver, map(path, b), st); }

int rename(const char *from, const char *to)
{
    char b1[PATH_MAX], b2[PATH_MAX];
    REAL(rename);
    return real_rename(map(from, b1), map(to, b2));
}

int link(const char *from, const char *to)
{
    char b1[PATH_MAX], b2[PATH_MAX];
    REAL(link);
    return real_link(map(from, b1), map(to, b2));
}

int symlink(const char *from, const char *to)
{
    char b1[PATH_MAX], b2[PATH_MAX];
    REAL(symlink);
    return real_symlink(map(from, b1), map(to, b2));
}

#define OPEN(name) \
    int name(const char *path, int flags, ...) \
    { \
        char b[PATH_MAX]; mode_t mode = 0; REAL(name); \
        if (flags & (O_CREAT | O_TMPFILE)) { va_list ap; va_start(ap, flags); mode = va_arg(ap, mode_t); va_end(ap); } \
        return real_##name(map(path, b), flags, mode); \
    }
OPEN(open)
OPEN(open64)

#define OPENAT(name) \
    int name(int fd, const char *path, int flags, ...) \
    { \
        char b[PATH_MAX]; mode_t mode = 0; REAL(name); \
        if (flags & (O_CREAT | O_TMPFILE)) { va_list ap; va_start(ap, flags); mode = va_arg(ap, mode_t); va_end(ap); } \
        return real_##name(fd, map(path, b), flags, mode); \
    }
OPENAT(openat)
OPENAT(openat64)

int __open_2(const char *path, int flags) { char b[PATH_MAX]; REAL(__open_2); return real___open_2(map(path, b), flags); }
int __open64_2(const char *path, int flags) { char b[PATH_MAX]; REAL(__open64_2); return real___open64_2(map(path, b), flags); }
