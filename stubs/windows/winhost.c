/*
 * Windows host stand-in for running the programs under Mono on Linux.
 * Built as a shared library and LD_PRELOADed into mono (together with MONO_IOMAP=all):
 *  - uname() reports the release 10.0.19045, so Environment.OSVersion is Windows 10;
 *  - the path arguments of the libc file calls that Mono uses have each '\' turned into '/',
 *    and a path that doesn't exist as written is looked up component by component without
 *    regard to case, as on Windows. So C:\x is the folder c:/x under the working folder and
 *    \\NAME\share\x is the folder /NAME/share/x. Mono's process start drops the drive letter
 *    (C:\x arrives as /x), so a missing absolute path that stands under c:/ is taken from there;
 *  - Process.Start of a document goes to $WINHOST_OPEN, else xdg-open (see the end of the file).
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
/* access: see below */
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

/*
 * Process.Start(document): Mono 6.8's shell-execute never reaches its xdg-open fallback
 * (ves_icall_..._ShellExecuteEx_internal tests the stale ret == FALSE after looking the
 * handler up and gives up), so it only succeeds when the document itself passes as an
 * executable. In mono only, a readable regular file without exec permission is reported
 * executable to access(X_OK), and execve() of such a file runs the opener instead:
 * $WINHOST_OPEN if set, else xdg-open, with the absolute path and without LD_PRELOAD.
 */
#include <errno.h>
extern char *program_invocation_short_name;

static int in_mono(void)
{
    return strncmp(program_invocation_short_name, "mono", 4) == 0;
}

/* a readable regular file that the real access() says is not executable */
static int is_document(const char *path)
{
    static int (*real_access)(const char *, int);
    if (!real_access) real_access = (int (*)(const char *, int))dlsym(RTLD_NEXT, "access");
    struct stat st;
    static int (*real_stat)(const char *, struct stat *);
    if (!real_stat) real_stat = (int (*)(const char *, struct stat *))dlsym(RTLD_NEXT, "stat");
    return real_stat(path, &st) == 0 && S_ISREG(st.st_mode)
        && real_access(path, X_OK) != 0 && real_access(path, R_OK) == 0;
}

int access(const char *a, int mode)
{
    REAL(access); char o[PATH_MAX];
    const char *p = fix(a, o);
    int r = real_access(p, mode), err = errno;
    if (r != 0 && (mode & X_OK) && err == EACCES && in_mono() && is_document(p)) return 0;
    errno = err;
    return r;
}

int execve(const char *a, char *const argv[], char *const envp[])
{
    REAL(execve); char o[PATH_MAX], abs[PATH_MAX];
    const char *p = fix(a, o);
    if (in_mono() && is_document(p)) {
        static __typeof__(realpath) *real_rp;
        if (!real_rp) real_rp = (__typeof__(realpath) *)dlsym(RTLD_NEXT, "realpath");
        if (!real_rp(p, abs)) { strncpy(abs, p, PATH_MAX - 1); abs[PATH_MAX - 1] = '\0'; }
        const char *opener = getenv("WINHOST_OPEN");
        if (!opener || !*opener) opener = "xdg-open";
        size_t n = 0;
        while (envp[n]) n++;
        char **env = malloc((n + 1) * sizeof *env), **e = env;
        if (!env) return -1;
        for (size_t i = 0; i < n; i++)
            if (strncmp(envp[i], "LD_PRELOAD=", 11) != 0) *e++ = envp[i];
        *e = NULL;
        char *args[] = { (char *)opener, abs, NULL };
        return execvpe(opener, args, env);
    }
    return real_execve(p, argv, envp);
}
