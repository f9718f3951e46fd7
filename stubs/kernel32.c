/*
 * Stand-in for the part of Windows' kernel32 that KWSETUP calls: GetPrivateProfileStringA,
 * WritePrivateProfileStringA and Sleep, built as libkernel32.so.
 *
 * Preloaded with LD_PRELOAD it also stands in for Windows' drive C: in file calls. Mono passes a
 * path such as C:\KLWEB\X either as one name in the working folder or as ./C:/KLWEB/X; both are
 * turned into /KLWEB/X, the place where Mono starts C:\X\y.exe. A mkdir there also makes the
 * missing parent folders, as Windows' CreateDirectory does for .NET. Drive D: is not mapped.
 *
 * Mono's drive calls (DriveInfo) see drive C: too: /proc/self/mountinfo, read through open, gets
 * a copy of the root's line with C as its mount point, and statfs/statvfs on C answer for /.
 */
#define _GNU_SOURCE
#include <ctype.h>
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
#include <sys/mman.h>
#include <sys/stat.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>
#include <sys/time.h>
#include <unistd.h>
#include <utime.h>

/* Returns p, or buf holding the mapped path when p has a component C: (or c:). */
static const char *map_path(const char *p, char *buf)
{
    if (p == NULL)
        return p;
    for (size_t i = 0; p[i]; i++) {
        if ((p[i] == 'C' || p[i] == 'c') && p[i + 1] == ':' && (i == 0 || p[i - 1] == '/') &&
            (p[i + 2] == '\\' || p[i + 2] == '/' || p[i + 2] == '\0')) {
            const char *rest = p + i + 2;
            size_t n = 0;
            buf[n++] = '/';
            if (*rest)
                rest++;
            for (; *rest && n < PATH_MAX - 1; rest++)
                buf[n++] = (*rest == '\\') ? '/' : *rest;
            buf[n] = '\0';
            return buf;
        }
    }
    return p;
}

#define REAL(name) static __typeof__(name) *real_##name; \
    if (!real_##name) real_##name = (__typeof__(name) *)dlsym(RTLD_NEXT, #name)
#define MAPPED(path) char buf_##path[PATH_MAX]; path = map_path(path, buf_##path)

#define MOUNTINFO "/proc/self/mountinfo"

/* The mount list with the root's line repeated as mount point C, in a file of its own. */
static int mountinfo_with_c(void)
{
    char line[4096], copy[4096] = "";
    FILE *in = fopen(MOUNTINFO, "r");
    int fd = memfd_create("mountinfo", 0);
    if (!in || fd < 0)
        return -1;
    while (fgets(line, sizeof line, in)) {
        write(fd, line, strlen(line));
        /* fields: id parent major:minor root mount-point ... */
        char *p = line;
        for (int i = 0; i < 4 && p; i++)
            if ((p = strchr(p, ' ')) != NULL)
                p++;
        if (p && strncmp(p, "/ ", 2) == 0)
            snprintf(copy, sizeof copy, "%.*sC%s", (int)(p - line), line, p + 1);
    }
    fclose(in);
    write(fd, copy, strlen(copy));
    lseek(fd, 0, SEEK_SET);
    return fd;
}

int open(const char *path, int flags, ...)
{
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    REAL(open); MAPPED(path);
    return strcmp(path, MOUNTINFO) == 0 ? mountinfo_with_c() : real_open(path, flags, mode);
}
int open64(const char *path, int flags, ...)
{
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    REAL(open64); MAPPED(path);
    return strcmp(path, MOUNTINFO) == 0 ? mountinfo_with_c() : real_open64(path, flags, mode);
}
int openat(int dir, const char *path, int flags, ...)
{
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    REAL(openat); MAPPED(path);
    return real_openat(dir, path, flags, mode);
}
int openat64(int dir, const char *path, int flags, ...)
{
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    REAL(openat64); MAPPED(path);
    return real_openat64(dir, path, flags, mode);
}
int stat(const char *path, struct stat *st) { REAL(stat); MAPPED(path); return real_stat(path, st); }
int stat64(const char *path, struct stat64 *st) { REAL(stat64); MAPPED(path); return real_stat64(path, st); }
int lstat(const char *path, struct stat *st) { REAL(lstat); MAPPED(path); return real_lstat(path, st); }
int lstat64(const char *path, struct stat64 *st) { REAL(lstat64); MAPPED(path); return real_lstat64(path, st); }
int fstatat(int dir, const char *path, struct stat *st, int flags)
{
    REAL(fstatat); MAPPED(path); return real_fstatat(dir, path, st, flags);
}
int fstatat64(int dir, const char *path, struct stat64 *st, int flags)
{
    REAL(fstatat64); MAPPED(path); return real_fstatat64(dir, path, st, flags);
}
int access(const char *path, int mode) { REAL(access); MAPPED(path); return real_access(path, mode); }
int rmdir(const char *path) { REAL(rmdir); MAPPED(path); return real_rmdir(path); }
int unlink(const char *path) { REAL(unlink); MAPPED(path); return real_unlink(path); }
int chmod(const char *path, mode_t mode) { REAL(chmod); MAPPED(path); return real_chmod(path, mode); }
DIR *opendir(const char *path) { REAL(opendir); MAPPED(path); return real_opendir(path); }
int utime(const char *path, const struct utimbuf *t) { REAL(utime); MAPPED(path); return real_utime(path, t); }
int utimes(const char *path, const struct timeval t[2]) { REAL(utimes); MAPPED(path); return real_utimes(path, t); }
int utimensat(int dir, const char *path, const struct timespec t[2], int flags)
{
    REAL(utimensat); MAPPED(path); return real_utimensat(dir, path, t, flags);
}
/* Drive C as Mono names it from the mount list is the root. */
#define DRIVE(path) MAPPED(path); if (strcmp(path, "C") == 0) path = "/"
int statfs(const char *path, struct statfs *st) { REAL(statfs); DRIVE(path); return real_statfs(path, st); }
int statfs64(const char *path, struct statfs64 *st) { REAL(statfs64); DRIVE(path); return real_statfs64(path, st); }
int statvfs(const char *path, struct statvfs *st) { REAL(statvfs); DRIVE(path); return real_statvfs(path, st); }
int statvfs64(const char *path, struct statvfs64 *st) { REAL(statvfs64); DRIVE(path); return real_statvfs64(path, st); }
char *realpath(const char *path, char *resolved) { REAL(realpath); MAPPED(path); return real_realpath(path, resolved); }
ssize_t readlink(const char *path, char *out, size_t size)
{
    REAL(readlink); MAPPED(path); return real_readlink(path, out, size);
}
int rename(const char *from, const char *to)
{
    REAL(rename); MAPPED(from); MAPPED(to); return real_rename(from, to);
}
int mkdir(const char *path, mode_t mode)
{
    REAL(mkdir);
    char buf[PATH_MAX];
    const char *mapped = map_path(path, buf);
    if (mapped != path) {
        for (char *s = buf + 1; (s = strchr(s, '/')) != NULL; s++) {
            *s = '\0';
            real_mkdir(buf, mode);
            *s = '/';
        }
    }
    return real_mkdir(mapped, mode);
}

/* ---- kernel32 ---- */

void Sleep(int ms) { usleep((useconds_t)ms * 1000); }

static char *trim(char *s)
{
    while (isspace((unsigned char)*s))
        s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1]))
        *--e = '\0';
    return s;
}

/* The ini file's Windows path as a path here: drive C: mapped, every \ turned into /. */
static const char *ini_path(const char *file, char *buf)
{
    if (map_path(file, buf) != buf)
        snprintf(buf, PATH_MAX, "%s", file);
    for (char *s = buf; *s; s++)
        if (*s == '\\')
            *s = '/';
    return buf;
}

/* -1 when line is no "[name]" header, else whether it names this section (without case). */
static int header(const char *line, const char *section)
{
    char copy[4096];
    snprintf(copy, sizeof copy, "%s", line);
    char *s = trim(copy), *e = strchr(s, ']');
    if (*s != '[' || !e)
        return -1;
    *e = '\0';
    return strcasecmp(trim(s + 1), section) == 0;
}

/* The value, copied to out, when line is "key=value" for this key (without case); else NULL. */
static const char *key_value(const char *line, const char *key, char *out, size_t size)
{
    char copy[4096];
    snprintf(copy, sizeof copy, "%s", line);
    char *eq = strchr(copy, '=');
    if (!eq || *trim(copy) == ';')
        return NULL;
    *eq = '\0';
    if (strcasecmp(trim(copy), key) != 0)
        return NULL;
    snprintf(out, size, "%s", trim(eq + 1));
    return out;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char path[PATH_MAX], line[4096], found[4096];
    const char *value = def ? def : "";
    FILE *f = fopen(ini_path(file, path), "r");
    if (f) {
        int in = 0, h;
        while (fgets(line, sizeof line, f)) {
            if ((h = header(line, section)) >= 0)
                in = h;
            else if (in && key_value(line, key, found, sizeof found)) {
                value = found;
                break;
            }
        }
        fclose(f);
    }
    if (size <= 0)
        return 0;
    int n = (int)strlen(value);
    if (n > size - 1)
        n = size - 1;
    memcpy(out, value, n);
    out[n] = '\0';
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char path[PATH_MAX], line[4096], found[4096];
    const char *name = ini_path(file, path);
    size_t cap = 1 << 16, len = 0;
    char *text = malloc(cap);
    if (!text)
        return 0;
    text[0] = '\0';
    int in = 0, done = 0;
    FILE *f = fopen(name, "r");

#define ADD(...) do { \
        int need = snprintf(NULL, 0, __VA_ARGS__); \
        while (len + need + 1 > cap) text = realloc(text, cap *= 2); \
        len += sprintf(text + len, __VA_ARGS__); \
    } while (0)

    if (f) {
        while (fgets(line, sizeof line, f)) {
            int h = header(line, section);
            if (h >= 0) {
                if (in && !done) {
                    ADD("%s=%s\r\n", key, value);
                    done = 1;
                }
                in = h;
            } else if (in && !done && key_value(line, key, found, sizeof found)) {
                ADD("%s=%s\r\n", key, value);
                done = 1;
                continue;
            }
            ADD("%s%s", line, strchr(line, '\n') ? "" : "\r\n");
        }
        fclose(f);
    }
    if (!done) {
        if (!in)
            ADD("[%s]\r\n", section);
        ADD("%s=%s\r\n", key, value);
    }
    f = fopen(name, "w");
    int ok = f && fwrite(text, 1, len, f) == len;
    if (f)
        ok = (fclose(f) == 0) && ok;
    free(text);
    return ok;
}
