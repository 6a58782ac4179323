/*
 * Shared part of the stand-ins for the programmer board DLLs (PFLASH1.dll, PROM.dll,
 * FTD2JtagSPI.dll), not the real driver: base folder, names and files.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "board.h"

static char base[4096];

void set_base(const char *path)
{
    char *s;

    base[0] = 0;
    s = to_path(path);
    if (s && strlen(s) < sizeof base)
        strcpy(base, s);
    free(s);
}

static char *join(const char *name)
{
    char *p = malloc(strlen(base) + strlen(name) + 2);

    if (name[0] == '/' || !base[0])
        strcpy(p, name);
    else
        sprintf(p, "%s/%s", base, name);
    return p;
}

char *to_path(const char *name)
{
    char *s, *c, *p;

    if (!name || !name[0])
        return NULL;
    s = strdup(name);
    for (c = s; *c; c++)
        if (*c == '\\')
            *c = '/';
    p = join(s);
    free(s);
    return p;
}

char *state(const char *name)
{
    return join(name);
}

unsigned char *load(const char *path, long *n)
{
    FILE *f = path ? fopen(path, "rb") : NULL;
    unsigned char *b;

    *n = 0;
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    *n = ftell(f);
    rewind(f);
    b = malloc(*n + 1);
    if (*n < 0 || fread(b, 1, *n, f) != (size_t)*n) {
        free(b);
        b = NULL;
        *n = 0;
    }
    fclose(f);
    return b;
}

int save(const char *path, const void *buf, long n)
{
    FILE *f = path ? fopen(path, "wb") : NULL;
    int bad;

    if (!f)
        return 1;
    bad = n > 0 && fwrite(buf, 1, n, f) != (size_t)n;
    return fclose(f) != 0 || bad;
}

int save_padded(const char *path, const unsigned char *mem, long len, long n)
{
    unsigned char *b = malloc(n + 1);
    int r;

    memset(b, 0xFF, n + 1);
    if (mem)
        memcpy(b, mem, len < n ? len : n);
    r = save(path, b, n);
    free(b);
    return r;
}
