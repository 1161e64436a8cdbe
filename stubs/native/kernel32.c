/*
 * Stand-in for kernel32's INI functions (GetPrivateProfileStringW /
 * WritePrivateProfileStringW) when the VB code runs under Mono on Linux.
 *
 * Mono marshals the VB "Declare Unicode" strings (ByVal and VBByRefStr alike)
 * as NUL-terminated UTF-8, so all strings here are char*.  The returned
 * buffer is copied back into the VB string by Mono's marshaller.
 *
 * Windows-like semantics: section and key names are matched case-insensitively;
 * a value is the text after the first '=', trimmed; lines starting with ';' are
 * comments; '\' in the file name is turned into '/'.  CRLF files are read and
 * written back with CRLF.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char *s; size_t len; } span;   /* a trimmed piece of a line */

static char *unix_path(const char *p)
{
    char *q = strdup(p ? p : ""), *c;
    for (c = q; *c; c++) if (*c == '\\') *c = '/';
    return q;
}

/* Whole file as a NUL-terminated buffer, or NULL if it cannot be read. */
static char *read_file(const char *path, size_t *n)
{
    FILE *f = fopen(path, "rb");
    char *buf;
    long sz;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); sz = ftell(f); fseek(f, 0, SEEK_SET);
    buf = malloc(sz > 0 ? sz + 1 : 1);
    *n = (sz > 0) ? fread(buf, 1, sz, f) : 0;
    buf[*n] = 0;
    fclose(f);
    return buf;
}

static span trim(char *s, size_t len)
{
    span r;
    while (len && isspace((unsigned char)*s)) s++, len--;
    while (len && isspace((unsigned char)s[len - 1])) len--;
    r.s = s; r.len = len;
    return r;
}

static int same(span a, const char *b)
{
    return a.len == strlen(b) && strncasecmp(a.s, b, a.len) == 0;
}

/* Splits buf in place into lines (without '\n'); returns the count. */
static size_t split_lines(char *buf, size_t n, char ***lines)
{
    size_t cnt = 0, cap = 16, i, start = 0;
    *lines = malloc(cap * sizeof(char *));
    if (n >= 3 && memcmp(buf, "\xEF\xBB\xBF", 3) == 0) start = 3;    /* UTF-8 BOM */
    for (i = start; i <= n; i++) {
        if (i < n && buf[i] != '\n') continue;
        if (i == n && i == start) break;           /* no empty line after last '\n' */
        if (cnt == cap) *lines = realloc(*lines, (cap *= 2) * sizeof(char *));
        buf[i] = 0;
        (*lines)[cnt++] = buf + start;
        start = i + 1;
    }
    return cnt;
}

/* Section name if the line is "[name]", else .s == NULL. */
static span section_of(char *line)
{
    span t = trim(line, strlen(line)), r = { NULL, 0 };
    char *end;
    if (t.len && t.s[0] == '[' && (end = memchr(t.s, ']', t.len)))
        r = trim(t.s + 1, end - t.s - 1);
    return r;
}

/* Key of a "key=value" line (value into *val), else .s == NULL. */
static span key_of(char *line, span *val)
{
    span t = trim(line, strlen(line)), r = { NULL, 0 };
    char *eq;
    if (!t.len || t.s[0] == ';' || !(eq = memchr(t.s, '=', t.len))) return r;
    if (val) *val = trim(eq + 1, t.s + t.len - eq - 1);
    return trim(t.s, eq - t.s);
}

int GetPrivateProfileStringW(const char *section, const char *key, const char *deflt,
                             char *returned, int nSize, const char *fileName)
{
    char *path = unix_path(fileName), *buf, **lines = NULL;
    span val = { (char *)(deflt ? deflt : ""), deflt ? strlen(deflt) : 0 };
    size_t n = 0, i, cnt, len, chars = 0;
    int in_sec = 0;

    while (val.len && val.s[val.len - 1] == ' ') val.len--;    /* default: trailing blanks */
    if (!returned || nSize <= 0) { free(path); return 0; }
    buf = read_file(path, &n);
    if (!section || !key) val.len = 0;           /* listing names is not supported */
    else if (buf) {
        cnt = split_lines(buf, n, &lines);
        for (i = 0; i < cnt; i++) {
            span s = section_of(lines[i]), v, k;
            if (s.s) { in_sec = same(s, section); continue; }
            if (in_sec && (k = key_of(lines[i], &v)).s && same(k, key)) { val = v; break; }
        }
    }
    len = val.len < (size_t)nSize - 1 ? val.len : (size_t)nSize - 1;
    while (len < val.len && len && ((unsigned char)val.s[len] & 0xC0) == 0x80) len--;
    memmove(returned, val.s, len);
    returned[len] = 0;
    for (i = 0; i < len; i++) chars += ((unsigned char)returned[i] & 0xC0) != 0x80;
    free(lines); free(buf); free(path);
    return (int)chars;
}

int WritePrivateProfileStringW(const char *section, const char *key, const char *value,
                               const char *fileName)
{
    char *path = unix_path(fileName), *buf, **lines = NULL;
    const char *nl;
    size_t n = 0, cnt = 0, i;
    long sec = -1, last = -1, hit = -1, end = -1;  /* line indices in the target section */
    FILE *f;

    if (!section) { free(path); return 1; }      /* "flush the cache": nothing to do */
    buf = read_file(path, &n);
    nl = (buf && memchr(buf, '\r', n)) ? "\r\n" : "\n";
    if (buf) cnt = split_lines(buf, n, &lines);
    for (i = 0; i < cnt; i++) {
        span s = section_of(lines[i]), k;
        if (s.s) {
            if (sec >= 0 && end < 0) end = i;
            if (sec < 0 && same(s, section)) sec = last = i;
            continue;
        }
        if (sec < 0 || end >= 0) continue;
        if (trim(lines[i], strlen(lines[i])).len) last = i;
        if (key && hit < 0 && (k = key_of(lines[i], NULL)).s && same(k, key)) hit = i;
    }
    if (sec >= 0 && end < 0) end = cnt;

    if (!(f = fopen(path, "wb"))) { free(lines); free(buf); free(path); return 0; }
    for (i = 0; i < cnt; i++) {
        if (!key && (long)i >= sec && (long)i < end) continue;          /* drop section */
        if ((long)i == hit) {
            if (value) fprintf(f, "%s=%s%s", key, value, nl);          /* replace key */
            continue;                                                   /* NULL value: delete */
        }
        fprintf(f, "%s\n", lines[i]);
        if ((long)i == last && hit < 0 && key && value)                 /* new key in section */
            fprintf(f, "%s=%s%s", key, value, nl);
    }
    if (sec < 0 && key && value)                                        /* new section */
        fprintf(f, "[%s]%s%s=%s%s", section, nl, key, value, nl);
    fclose(f);
    free(lines); free(buf); free(path);
    return 1;
}
