/*
 * Windows host stand-in for running the programs under Mono on Linux.
 * Built as a shared library and LD_PRELOADed into mono (together with MONO_IOMAP=all):
 *  - uname() reports the release 10.0.19045, so Environment.OSVersion is Windows 10;
 *  - the path arguments of the libc file calls that Mono uses have each '\' turned into '/',
 *    and a path that doesn't exist as written is looked up component by component without
 *    regard to case, as on Windows. So C:\x is the folder c:/x under the working folder and
 *    \\NAME\share\x is the folder /NAME/share/x. Mono's process start drops the drive letter
 *    (C:\x arrives as /x), so a missing absolute path that stands under c:/ is taken from there.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>
#include <sys/time.h>
#include <sys/utsname.h>
#include <unistd.h>
#include <utime.h>

#define REAL(name) static __typeof__(name) *real_##name; \
    if (!real_##name) real_##name = (__typeof__(name) *)dlsym(RTLD_NEXT, #name)

static int exists(const char *path)
{
    struct stat st;
    static int (*real_lstat)(const char *, struct stat *);
    if (!real_lstat) real_lstat = (int (*)(const char *, struct stat *))dlsym(RTLD_NEXT, "lstat");
    return real_lstat(path, &st) == 0;
}

static const char *lookup(const char *path, char *out);

/* Writes the Linux form of path into out; returns out, or path itself when nothing changes. */
static const char *fix(const char *path, char *out)
{
    const char *result = lookup(path, out);
    if (result && result[0] == '/' && result[1] != '/' && !exists(result) && strlen(result) < PATH_MAX - 3) {
        char drive[PATH_MAX], found[PATH_MAX];
        snprintf(drive, sizeof drive, "c:%s", result);
        const char *onc = lookup(drive, found);
        if (exists(onc)) { strcpy(out, onc); return out; }
    }
    return result;
}

static const char *lookup(const char *path, char *out)
{
    if (!path || (!strchr(path, '\\') && exists(path))) return path;
    size_t len = strlen(path);
    if (len >= PATH_MAX) return path;
    char slashed[PATH_MAX];
    for (size_t i = 0; i <= len; i++) slashed[i] = path[i] == '\\' ? '/' : path[i];
    if (exists(slashed)) { strcpy(out, slashed); return out; }

    /* case-insensitive lookup, component by component */
    out[0] = '\0';
    const char *p = slashed;
    if (*p == '/') { strcpy(out, "/"); while (*p == '/') p++; }
    while (*p) {
        const char *end = strchr(p, '/');
        size_t n = end ? (size_t)(end - p) : strlen(p);
        char comp[NAME_MAX + 1];
        if (n > NAME_MAX) { strcat(out, p); return out; }
        memcpy(comp, p, n); comp[n] = '\0';
        size_t base = strlen(out);
        if (base + n + 2 >= PATH_MAX) return path;
        strcat(out, comp);
        if (!exists(out)) {
            out[base] = '\0';
            static DIR *(*real_opendir)(const char *);
            if (!real_opendir) real_opendir = (DIR * (*)(const char *))dlsym(RTLD_NEXT, "opendir");
            DIR *d = real_opendir(base ? out : ".");
            int found = 0;
            if (d) {
                struct dirent *e;
                while ((e = readdir(d))) {
                    if (strcasecmp(e->d_name, comp) == 0) { strcat(out, e->d_name); found = 1; break; }
                }
                closedir(d);
            }
            if (!found) { strcat(out, p); return out; }
        }
        if (!end) break;
        strcat(out, "/");
        p = end;
        while (*p == '/') p++;
    }
    return out;
}

int uname(struct utsname *buf)
{
    REAL(uname);
    int r = real_uname(buf);
    if (r == 0) strcpy(buf->release, "10.0.19045");
    return r;
}

#define WRAP1(ret, name, T1) \
    ret name(const char *a, T1 b) { REAL(name); char o[PATH_MAX]; return real_##name(fix(a, o), b); }
#define WRAP0(ret, name) \
    ret name(const char *a) { REAL(name); char o[PATH_MAX]; return real_##name(fix(a, o)); }
#define WRAP2(ret, name) \
    ret name(const char *a, const char *b) { REAL(name); char o[PATH_MAX], o2[PATH_MAX]; return real_##name(fix(a, o), fix(b, o2)); }

WRAP1(int, stat, struct stat *)
WRAP1(int, lstat, struct stat *)
WRAP1(int, stat64, struct stat64 *)
WRAP1(int, lstat64, struct stat64 *)
WRAP1(int, access, int)
WRAP1(int, mkdir, mode_t)
WRAP1(int, chmod, mode_t)
WRAP1(char *, realpath, char *)
WRAP1(int, statfs, struct statfs *)
WRAP1(int, statvfs, struct statvfs *)
WRAP1(int, utime, const struct utimbuf *)
WRAP1(FILE *, fopen, const char *)
WRAP1(FILE *, fopen64, const char *)
WRAP0(int, rmdir)
WRAP0(int, unlink)
WRAP0(int, chdir)
WRAP0(DIR *, opendir)
WRAP2(int, rename)
WRAP2(int, link)

int utimes(const char *a, const struct timeval b[2])
{
    REAL(utimes); char o[PATH_MAX];
    return real_utimes(fix(a, o), b);
}

int symlink(const char *a, const char *b)
{
    REAL(symlink); char o[PATH_MAX];
    return real_symlink(a, fix(b, o));
}

ssize_t readlink(const char *a, char *buf, size_t size)
{
    REAL(readlink); char o[PATH_MAX];
    return real_readlink(fix(a, o), buf, size);
}

int open(const char *a, int flags, ...)
{
    REAL(open); char o[PATH_MAX];
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    return real_open(fix(a, o), flags, mode);
}

int open64(const char *a, int flags, ...)
{
    REAL(open64); char o[PATH_MAX];
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    return real_open64(fix(a, o), flags, mode);
}
