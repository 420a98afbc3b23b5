/*
 * Stand-in for kernel32.dll's GetPrivateProfileString and WritePrivateProfileString, the two
 * Win32 calls the add-in's cIni class declares. Built with gcc into libkernel32.so; the add-in's
 * OBVOZOArcGISRiverCensus.dll.config maps "kernel32.dll" to it. Mono calls the plain names and
 * marshals every string (Auto and Ansi alike) as UTF-8.
 * Ini semantics as Windows has them: [section] and key=value lines, names compared without case,
 * blanks around names and values ignored, a missing section or key (or file) gives the default,
 * a written key replaces its line in place or is added at the end of its section (the section at
 * the end of the file), a missing file is created, a NULL value deletes the key and a NULL key
 * the section. Backslashes in the file name are read as path separators.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

typedef struct { const char *s, *e, *next; } line_t;   /* line text [s,e), next line start */

static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *buf;
    long n;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); n = ftell(f); fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    *len = fread(buf, 1, n, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

static char *unix_path(const char *p)
{
    char *r = strdup(p ? p : ""), *c;
    for (c = r; *c; c++) if (*c == '\\') *c = '/';
    return r;
}

static void trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s)) (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int get_line(const char *p, const char *end, line_t *l)
{
    if (p >= end) return 0;
    l->s = p;
    while (p < end && *p != '\n') p++;
    l->next = p < end ? p + 1 : p;
    l->e = (p > l->s && p[-1] == '\r') ? p - 1 : p;
    return 1;
}

static int same(const char *s, const char *e, const char *name)
{
    size_t n = strlen(name);
    return (size_t)(e - s) == n && strncasecmp(s, name, n) == 0;
}

/* The section name of a "[name]" line, or 0 when the line is no section header. */
static int section_of(const line_t *l, const char **s, const char **e)
{
    const char *a = l->s, *b = l->e, *c;
    trim(&a, &b);
    if (a >= b || *a != '[') return 0;
    for (c = a + 1; c < b && *c != ']'; c++) ;
    *s = a + 1; *e = c;
    trim(s, e);
    return 1;
}

/* Key and value of a "key=value" line; 0 when the line has no '='. */
static int key_of(const line_t *l, const char **ks, const char **ke, const char **vs, const char **ve)
{
    const char *eq = memchr(l->s, '=', l->e - l->s);
    if (!eq) return 0;
    *ks = l->s; *ke = eq; trim(ks, ke);
    *vs = eq + 1; *ve = l->e; trim(vs, ve);
    return 1;
}

/* Finds the section and the key in it. *sec_end = start of the line after the section's last
 * non-blank line (NULL if there is no such section); returns the key's line or NULL. */
static const line_t *find(const char *buf, size_t len, const char *app, const char *key,
                          line_t *found, const char **sec_end)
{
    const char *p = buf, *end = buf + len, *s, *e, *ks, *ke, *vs, *ve;
    line_t l;
    int in = 0;
    *sec_end = NULL;
    while (get_line(p, end, &l)) {
        p = l.next;
        if (section_of(&l, &s, &e)) {
            if (in) break;
            if (same(s, e, app)) { in = 1; *sec_end = l.next; }
            continue;
        }
        if (!in) continue;
        s = l.s; e = l.e; trim(&s, &e);
        if (s < e) *sec_end = l.next;
        if (key && key_of(&l, &ks, &ke, &vs, &ve) && same(ks, ke, key)) { *found = l; return found; }
    }
    return NULL;
}

unsigned int GetPrivateProfileString(const char *app, const char *key, const char *def,
                                     char *ret, unsigned int size, const char *file)
{
    size_t len = 0, n;
    char *path = unix_path(file), *buf = read_file(path, &len);
    const char *vs = def ? def : "", *ve = vs + strlen(vs), *sec_end, *ks, *ke;
    line_t l;
    free(path);
    if (!ret || size == 0) { free(buf); return 0; }
    while (ve > vs && ve[-1] == ' ') ve--;          /* Windows drops trailing blanks of the default */
    if (buf && app && key && find(buf, len, app, key, &l, &sec_end)) {
        key_of(&l, &ks, &ke, &vs, &ve);
        if (ve - vs >= 2 && (*vs == '"' || *vs == '\'') && ve[-1] == *vs) { vs++; ve--; }
    }
    n = ve - vs;
    if (n > size - 1) {                              /* cut to the buffer, not inside a UTF-8 character */
        n = size - 1;
        while (n > 0 && ((unsigned char)vs[n] & 0xC0) == 0x80) n--;
    }
    memcpy(ret, vs, n);
    ret[n] = 0;
    free(buf);
    return (unsigned int)n;
}

int WritePrivateProfileString(const char *app, const char *key, const char *value, const char *file)
{
    size_t len = 0;
    char *path = unix_path(file), *buf = read_file(path, &len);
    const char *nl, *cut_s, *cut_e, *sec_end, *p, *s, *e;
    char *add = NULL;
    line_t l;
    FILE *f;
    int ok;
    if (!app) { free(path); free(buf); return 0; }
    if (!buf) { buf = strdup(""); len = 0; }
    nl = (len == 0 || strstr(buf, "\r\n")) ? "\r\n" : "\n";
    add = malloc(strlen(app) + (key ? strlen(key) : 0) + (value ? strlen(value) : 0) + 16);
    add[0] = 0;
    if (!key) {                                      /* delete the whole section */
        cut_s = cut_e = buf + len;
        for (p = buf; get_line(p, buf + len, &l); p = l.next) {
            if (!section_of(&l, &s, &e)) continue;
            if (cut_s != buf + len) { cut_e = l.s; break; }
            if (same(s, e, app)) cut_s = l.s;
        }
    } else if (find(buf, len, app, key, &l, &sec_end)) {
        cut_s = l.s;                                 /* replace (or delete) the key's line in place */
        cut_e = l.next;
        if (value) sprintf(add, "%s=%s%s", key, value, l.next > l.e ? nl : "");
    } else if (!value) {
        cut_s = cut_e = buf + len;                   /* nothing to delete */
    } else if (sec_end) {
        cut_s = cut_e = sec_end;                     /* add at the end of the section */
        if (sec_end[-1] != '\n') strcat(add, nl);
        sprintf(add + strlen(add), "%s=%s%s", key, value, nl);
    } else {
        cut_s = cut_e = buf + len;                   /* add the section at the end of the file */
        if (len > 0 && buf[len - 1] != '\n') strcat(add, nl);
        sprintf(add + strlen(add), "[%s]%s%s=%s%s", app, nl, key, value, nl);
    }
    f = fopen(path, "wb");
    ok = f != NULL;
    if (f) {
        fwrite(buf, 1, cut_s - buf, f);
        fwrite(add, 1, strlen(add), f);
        fwrite(cut_e, 1, buf + len - cut_e, f);
        ok = fclose(f) == 0;
    }
    free(add); free(buf); free(path);
    return ok;
}
