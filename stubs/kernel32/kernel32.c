/* Stand-in for the two INI functions of Windows' kernel32.dll that recordii.vb declares, which
   this machine does not have: GetPrivateProfileStringA and WritePrivateProfileStringA, doing the
   real work on INI files. A file name written with backslashes is read with '/'. Built by gcc
   into libkernel32.so. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *name) {
    char *path = strdup(name);
    for (char *p = path; *p; p++)
        if (*p == '\\') *p = '/';
    return path;
}

/* The whole file as text, or NULL when it cannot be read. */
static char *read_all(const char *name) {
    char *path = unix_path(name);
    FILE *f = fopen(path, "rb");
    free(path);
    if (f == NULL) return NULL;
    fseek(f, 0, SEEK_END);
    long size = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *text = malloc(size + 1);
    size_t got = fread(text, 1, size, f);
    text[got] = '\0';
    fclose(f);
    return text;
}

/* Line [start, end) without its surrounding blanks. */
static void trim(const char **start, const char **end) {
    while (*start < *end && isspace((unsigned char)**start)) (*start)++;
    while (*end > *start && isspace((unsigned char)(*end)[-1])) (*end)--;
}

static int same(const char *a, const char *a_end, const char *b) {
    size_t n = strlen(b);
    return (size_t)(a_end - a) == n && strncasecmp(a, b, n) == 0;
}

/* Finds the key of a section. line_at/line_end: the key's line, NULL when missing;
   section_end: where a new key of the section goes (NULL when the section is missing). */
static void find_key(const char *text, const char *section, const char *key, const char **line_at,
                     const char **line_end, const char **value, const char **value_end,
                     const char **section_end) {
    int in_section = 0;
    *line_at = NULL;
    *section_end = NULL;
    for (const char *p = text; *p;) {
        const char *next = strchr(p, '\n');
        next = next ? next + 1 : p + strlen(p);
        const char *s = p, *e = next;
        trim(&s, &e);
        if (s < e && *s == '[') {
            const char *n = s + 1, *ne = memchr(s, ']', e - s);
            if (in_section) return;
            if (ne != NULL) { trim(&n, &ne); in_section = same(n, ne, section); }
            if (in_section) *section_end = next;
        } else if (in_section) {
            const char *eq = s < e ? memchr(s, '=', e - s) : NULL;
            if (s < e) *section_end = next;
            if (eq != NULL) {
                const char *k = s, *ke = eq;
                trim(&k, &ke);
                if (same(k, ke, key)) {
                    const char *v = eq + 1, *ve = e;
                    trim(&v, &ve);
                    *line_at = p; *line_end = next; *value = v; *value_end = ve;
                    return;
                }
            }
        }
        p = next;
    }
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *deflt,
                                      char *buffer, unsigned int size, const char *file) {
    char *text = read_all(file);
    const char *line, *line_end, *value = deflt ? deflt : "", *value_end = NULL, *section_end;
    if (text != NULL) find_key(text, section, key, &line, &line_end, &value, &value_end, &section_end);
    if (text == NULL || line == NULL) { value = deflt ? deflt : ""; value_end = value + strlen(value); }
    unsigned int n = 0;
    if (size > 0) {
        n = (unsigned int)(value_end - value);
        if (n > size - 1) n = size - 1;
        memcpy(buffer, value, n);
        buffer[n] = '\0';
    }
    free(text);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file) {
    char *text = read_all(file);
    if (text == NULL) text = strdup("");
    const char *line = NULL, *line_end, *v, *ve, *section_end = NULL;
    find_key(text, section, key, &line, &line_end, &v, &ve, &section_end);
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (f == NULL) { free(text); return 0; }
    if (line != NULL) {             /* the key's line is replaced, the rest kept */
        fwrite(text, 1, line - text, f);
        fprintf(f, "%s=%s\r\n", key, value);
        fputs(line_end, f);
    } else if (section_end != NULL) { /* a new key at the end of its section */
        fwrite(text, 1, section_end - text, f);
        if (section_end > text && section_end[-1] != '\n') fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value);
        fputs(section_end, f);
    } else {                        /* a new section at the end of the file */
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    }
    fclose(f);
    free(text);
    return 1;
}
