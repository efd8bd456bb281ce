/* Stand-in for the two kernel32 calls of IniFile.vb (GetPrivateProfileString and
 * WritePrivateProfileString) so that DllImport("kernel32") works under Mono on Linux.
 * Strings arrive as UTF-8. Sections and keys are case-insensitive; a missing key gives the
 * default; writing replaces the key or appends it (and its section). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb");
    long n;
    char *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    n = (long)fread(buf, 1, n, f);
    buf[n] = 0;
    fclose(f);
    return buf;
}

/* Trims a [from, to) range in place; returns the new start and sets *len. */
static const char *trim(const char *from, const char *to, size_t *len)
{
    while (from < to && isspace((unsigned char)*from)) from++;
    while (to > from && isspace((unsigned char)to[-1])) to--;
    *len = (size_t)(to - from);
    return from;
}

static int same(const char *a, size_t alen, const char *b)
{
    return alen == strlen(b) && strncasecmp(a, b, alen) == 0;
}

/* Walks the lines of text. For the key line of section/key, sets *line_start and *line_end;
 * for the section, sets *sect_end to the end of its last non-blank line (or NULL if absent). */
static void find(const char *text, const char *section, const char *key,
                 const char **line_start, const char **line_end, const char **sect_end)
{
    const char *p = text;
    int in = 0;
    *line_start = *line_end = *sect_end = NULL;
    while (*p) {
        const char *e = strchr(p, '\n');
        const char *s, *eq;
        size_t len;
        if (!e) e = p + strlen(p);
        s = trim(p, e, &len);
        if (len > 1 && s[0] == '[' && s[len - 1] == ']') {
            in = same(s + 1, len - 2, section);
            if (in) *sect_end = e;
        } else if (in && len > 0) {
            *sect_end = e;
            eq = memchr(s, '=', len);
            if (eq && s[0] != ';' && !*line_start) {
                size_t klen;
                const char *k = trim(s, eq, &klen);
                if (same(k, klen, key)) { *line_start = p; *line_end = e; }
            }
        }
        p = *e ? e + 1 : e;
    }
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *path)
{
    char *text = read_all(path);
    const char *ls, *le, *se, *v = def;
    size_t vlen = strlen(v);
    if (text) {
        find(text, section, key, &ls, &le, &se);
        if (ls) v = trim(strchr(ls, '=') + 1, le, &vlen);
    }
    if (vlen > (size_t)size - 1) vlen = (size_t)size - 1;
    memcpy(ret, v, vlen);
    ret[vlen] = 0;
    free(text);
    return (int)vlen;
}

long WritePrivateProfileString(const char *section, const char *key, const char *val, const char *path)
{
    char *text, *out;
    const char *ls, *le, *se;
    size_t tlen;
    FILE *f;
    text = read_all(path);
    if (!text) text = calloc(1, 1);
    tlen = strlen(text);
    out = malloc(tlen + strlen(section) + strlen(key) + strlen(val) + 16);
    out[0] = 0;
    find(text, section, key, &ls, &le, &se);
    if (ls) {                         /* replace the key line */
        strncat(out, text, (size_t)(ls - text));
        sprintf(out + strlen(out), "%s=%s", key, val);
        strcat(out, le);
    } else if (se) {                  /* append to the end of the section */
        strncat(out, text, (size_t)(se - text));
        sprintf(out + strlen(out), "\n%s=%s", key, val);
        strcat(out, se);
    } else {                          /* append a new section */
        strcpy(out, text);
        if (tlen && text[tlen - 1] != '\n') strcat(out, "\n");
        sprintf(out + strlen(out), "[%s]\n%s=%s\n", section, key, val);
    }
    f = fopen(path, "wb");
    if (f) { fputs(out, f); fclose(f); }
    free(text);
    free(out);
    return f != NULL;
}
