/*
 * stand-in for the three kernel32 file calls declared in FileManage.vb (CopyFileA,
 * GetFileAttributesA, SetFileAttributesA), not kernel32 itself. The
 * Declares are Ansi, so names arrive as UTF-8; "\" is taken as "/". Nonzero means
 * success, as in kernel32. Attributes map to what Linux has: directory (0x10),
 * read-only (0x01, no write bit), hidden (0x02, name starting with "."), otherwise
 * normal (0x80); INVALID_FILE_ATTRIBUTES (0xFFFFFFFF) when the name cannot be read.
 */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))

static char *local(const char *name)
{
    char *s = strdup(name ? name : ""), *c;

    for (c = s; *c; c++)
        if (*c == '\\')
            *c = '/';
    return s;
}

static int copy_file(const char *from, const char *to, int fail_if_exists)
{
    struct stat a, b;
    char buf[65536];
    ssize_t n = 0;
    int in, out, ok = 1;

    if (stat(from, &a) || !S_ISREG(a.st_mode))
        return 0;
    if (!stat(to, &b)) {
        if (fail_if_exists)
            return 0;
        if (a.st_dev == b.st_dev && a.st_ino == b.st_ino)
            return 1;
    }
    in = open(from, O_RDONLY);
    if (in < 0)
        return 0;
    out = open(to, O_WRONLY | O_CREAT | O_TRUNC, a.st_mode & 0777);
    if (out < 0) {
        close(in);
        return 0;
    }
    while (ok && (n = read(in, buf, sizeof buf)) > 0)
        ok = write(out, buf, n) == n;
    close(in);
    return close(out) == 0 && ok && n == 0;
}

EXPORT int32_t CopyFileA(const char *existing, const char *new_name, int32_t fail_if_exists)
{
    char *a = local(existing), *b = local(new_name);
    int ok = copy_file(a, b, fail_if_exists != 0);

    free(a);
    free(b);
    return ok;
}

EXPORT int32_t GetFileAttributesA(const char *name)
{
    char *s = local(name), *base = strrchr(s, '/');
    struct stat a;
    int32_t r = 0;

    base = base ? base + 1 : s;
    if (stat(s, &a)) {
        free(s);
        return 0xFFFFFFFF;
    }
    if (S_ISDIR(a.st_mode))
        r |= 0x10;
    if (!(a.st_mode & 0222))
        r |= 0x01;
    if (base[0] == '.' && strcmp(base, ".") && strcmp(base, ".."))
        r |= 0x02;
    free(s);
    return r ? r : 0x80;
}

/* Only read-only (0x01) maps to Linux: set, it clears the write bits; clear, it gives the owner's back. */
EXPORT int32_t SetFileAttributesA(const char *name, int32_t attributes)
{
    char *s = local(name);
    struct stat a;
    int ok;

    ok = !stat(s, &a) &&
         !chmod(s, (attributes & 0x01) ? (a.st_mode & 07555) : (a.st_mode & 07777) | S_IWUSR);
    free(s);
    return ok;
}
