/* Stand-in for kernel32's INI functions (GetPrivateProfileStringA, WritePrivateProfileStringA),
 * which Linux lacks. Tools.vb declares them from "kernel32"; GaltaZo.dll.config maps that name to
 * this library. Real INI files: sections and keys matched case-insensitively, '\' in the file
 * name read as '/'. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* The whole file as text (NULL when it cannot be read); path gets the file name with '/'. */
static char *load(const char *file, char *path, size_t size)
{
    FILE *f;
    long n;
    char *buf;
    size_t i;

    snprintf(path, size, "%s", file);
    for (i = 0; path[i]; i++)
        if (path[i] == '\\') path[i] = '/';
    f = fopen(path, "rb");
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

/* The line from s to its end (without '\r' and '\n'), blanks trimmed, in out. */
static size_t line(const char *s, char *out, size_t size)
{
    size_t n = strcspn(s, "\r\n"), b = 0;
    while (b < n && isspace((unsigned char)s[b])) b++;
    while (n > b && isspace((unsigned char)s[n - 1])) n--;
    if (n - b >= size) n = b + size - 1;
    memcpy(out, s + b, n - b);
    out[n - b] = 0;
    return strcspn(s, "\n");
}

/* 1 when the trimmed line t is "[section]". */
static int is_section(const char *t, const char *section)
{
    size_t n = strlen(t), m = strlen(section);
    return n == m + 2 && t[0] == '[' && t[n - 1] == ']' && strncasecmp(t + 1, section, m) == 0;
}

/* The value when the trimmed line t is "key=value", else NULL. */
static const char *key_value(char *t, const char *key)
{
    char *eq = strchr(t, '='), *e;
    if (!eq) return NULL;
    for (e = eq; e > t && isspace((unsigned char)e[-1]); e--) ;
    if ((size_t)(e - t) != strlen(key) || strncasecmp(t, key, e - t) != 0) return NULL;
    for (eq++; isspace((unsigned char)*eq); eq++) ;
    return eq;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    char path[4096], t[4096];
    char *buf = load(file, path, sizeof path), *s;
    const char *v = def ? def : "";
    int in = 0, n;

    for (s = buf; s && *s; ) {
        s += line(s, t, sizeof t);
        if (*s) s++;
        if (t[0] == '[') in = is_section(t, section);
        else if (in && key_value(t, key)) { v = key_value(t, key); break; }
    }
    n = (int)strlen(v);
    if (n > size - 1) n = size - 1;
    if (n < 0) n = 0;
    memcpy(ret, v, n);
    if (size > 0) ret[n] = 0;
    free(buf);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char path[4096], t[4096];
    char *buf = load(file, path, sizeof path), *s, *at = NULL, *end = NULL, *cut;
    FILE *f;
    int in = 0;

    /* at: the key's line to replace; end: where a new key goes (after the section's last line). */
    for (s = buf; s && *s; ) {
        char *l = s;
        s += line(s, t, sizeof t);
        if (*s) s++;
        if (t[0] == '[') in = is_section(t, section);
        if (in && t[0] == '[') end = s;
        else if (in && t[0]) end = s;
        if (in && t[0] != '[' && key_value(t, key)) { at = l; end = s; break; }
    }
    f = fopen(path, "wb");
    if (!f) { free(buf); return 0; }
    if (!buf) buf = calloc(1, 1);
    if (!end) {
        fputs(buf, f);
        if (*buf && buf[strlen(buf) - 1] != '\n') fputs("\n", f);
        fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    } else {
        cut = at ? at : end;
        fwrite(buf, 1, cut - buf, f);
        if (cut > buf && cut[-1] != '\n') fputs("\n", f);
        fprintf(f, "%s=%s\n", key, value);
        fputs(end, f);
    }
    fclose(f);
    free(buf);
    return 1;
}
