/* Stand-in for the private-profile (INI file) functions of Windows' KERNEL32.DLL that
   FenbeLorForm declares. Under Mono, FenbeLor.dll.config maps those names to this library.
   Sections and keys match without regard to case, and '\' in a path is a separator. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    long section_end; /* where a new key of the section goes; -1: no such section */
    long line_start, line_end, value_start, value_end; /* the key's line; line_start -1: no key */
} spot;

static void unix_path(const char *file, char *path, size_t size)
{
    snprintf(path, size, "%s", file);
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
}

static char *load(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    rewind(f);
    char *text = calloc(n + 1, 1);
    if (fread(text, 1, n, f) != (size_t)n)
        text[0] = 0;
    fclose(f);
    return text;
}

static void trim(const char *t, long *b, long *e)
{
    while (*b < *e && isspace((unsigned char)t[*b]))
        (*b)++;
    while (*e > *b && isspace((unsigned char)t[*e - 1]))
        (*e)--;
}

static int same(const char *t, long b, long e, const char *name)
{
    return strlen(name) == (size_t)(e - b) && strncasecmp(t + b, name, e - b) == 0;
}

static void find(const char *t, const char *app, const char *key, spot *p)
{
    long n = strlen(t), pos = 0;
    int inside = 0;
    p->section_end = p->line_start = -1;
    while (pos < n) {
        long end = pos;
        while (end < n && t[end] != '\n')
            end++;
        long next = end < n ? end + 1 : n, b = pos, e = end;
        trim(t, &b, &e);
        if (b < e && t[b] == '[') {
            long ce = e > b + 1 && t[e - 1] == ']' ? e - 1 : e, cb = b + 1;
            trim(t, &cb, &ce);
            inside = same(t, cb, ce, app);
        } else if (inside && b < e) {
            const char *eq = memchr(t + b, '=', e - b);
            long kb = b, ke = eq ? eq - t : e;
            trim(t, &kb, &ke);
            if (eq && same(t, kb, ke, key)) {
                p->line_start = pos;
                p->line_end = next;
                p->value_start = eq - t + 1;
                p->value_end = e;
                trim(t, &p->value_start, &p->value_end);
                return;
            }
        }
        if (inside && b < e)
            p->section_end = next;
        pos = next;
    }
}

/* Reads the key's value, or the default when the file, section or key is absent. */
int GetPrivateProfileString(const char *app, const char *key, const char *def, char *out, int size, const char *file)
{
    char path[4096];
    spot p = {-1, -1};
    unix_path(file, path, sizeof path);
    char *t = load(path);
    if (t)
        find(t, app, key, &p);
    const char *value = p.line_start >= 0 ? t + p.value_start : def ? def : "";
    long len = p.line_start >= 0 ? p.value_end - p.value_start : (long)strlen(value);
    if (size <= 0)
        len = 0;
    else {
        if (len > size - 1)
            len = size - 1;
        memcpy(out, value, len);
        out[len] = 0;
    }
    free(t);
    return len;
}

int GetPrivateProfileInt(const char *app, const char *key, int def, const char *file)
{
    char value[64];
    if (GetPrivateProfileString(app, key, "", value, sizeof value, file) == 0)
        return def;
    return atoi(value);
}

/* Replaces the key's value, or adds the key, the section or the file. */
int WritePrivateProfileString(const char *app, const char *key, const char *value, const char *file)
{
    char path[4096];
    spot p = {-1, -1};
    unix_path(file, path, sizeof path);
    char *t = load(path);
    if (!t)
        t = calloc(1, 1);
    find(t, app, key, &p);
    FILE *f = fopen(path, "wb");
    if (!f) {
        free(t);
        return 0;
    }
    long n = strlen(t), at = p.line_start >= 0 ? p.line_start : p.section_end >= 0 ? p.section_end : n;
    fwrite(t, 1, at, f);
    if (at > 0 && t[at - 1] != '\n')
        fputc('\n', f);
    if (p.section_end < 0)
        fprintf(f, "[%s]\n", app);
    fprintf(f, "%s=%s\n", key, value);
    fputs(t + (p.line_start >= 0 ? p.line_end : at), f);
    fclose(f);
    free(t);
    return 1;
}
