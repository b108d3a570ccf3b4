/*
 * Stand-in for kernel32.dll on Linux: only the two INI-file functions that cConfig declares,
 * GetPrivateProfileStringA and WritePrivateProfileStringA, over a plain text INI file.
 * Sections and keys match without regard to case; values are trimmed of surrounding blanks.
 * rentevan.dll.config maps kernel32.dll to this library under Mono.
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The whole file as a NUL-ended text, or NULL when it cannot be read. */
static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb");
    char *text;
    long n;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(n + 1);
    if (text) text[fread(text, 1, n, f)] = 0;
    fclose(f);
    return text;
}

/* Narrows [*s, *e) past blanks, tabs and line ends at both sides. */
static void trim(const char **s, const char **e)
{
    while (*s < *e && strchr(" \t\r\n", **s)) (*s)++;
    while (*e > *s && strchr(" \t\r\n", (*e)[-1])) (*e)--;
}

static int same(const char *s, const char *e, const char *name)
{
    return (size_t)(e - s) == strlen(name) && strncasecmp(s, name, e - s) == 0;
}

/* The section a line opens, as [*s, *e), or 0 when the line opens none. */
static int section_of(const char *line, const char *end, const char **s, const char **e)
{
    const char *close;
    trim(&line, &end);
    if (line == end || *line != '[') return 0;
    close = memchr(line, ']', end - line);
    if (!close) return 0;
    *s = line + 1;
    *e = close;
    trim(s, e);
    return 1;
}

/* The key a line sets, as [*s, *e), with its value as [*vs, *ve), or 0 when it sets none. */
static int key_of(const char *line, const char *end, const char **s, const char **e,
                  const char **vs, const char **ve)
{
    const char *eq = memchr(line, '=', end - line);
    if (!eq) return 0;
    *s = line;
    *e = eq;
    trim(s, e);
    *vs = eq + 1;
    *ve = end;
    trim(vs, ve);
    return 1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char *text = read_all(file);
    const char *line, *end, *s, *e, *vs = NULL, *ve = NULL;
    int in_section = 0, n;
    for (line = text; line && *line && !vs; line = *end ? end + 1 : end) {
        end = strchr(line, '\n');
        if (!end) end = line + strlen(line);
        if (section_of(line, end, &s, &e))
            in_section = same(s, e, section);
        else if (in_section && key_of(line, end, &s, &e, &vs, &ve) && !same(s, e, key))
            vs = NULL;
    }
    if (!vs) {
        vs = def ? def : "";
        ve = vs + strlen(vs);
    }
    n = size > 0 ? (int)(ve - vs) : 0;
    if (n > size - 1) n = size - 1;
    if (size > 0) {
        memcpy(buffer, vs, n);
        buffer[n] = 0;
    }
    free(text);
    return n;
}

/* Replaces the key's line, deletes it when value is NULL, or adds the key and its section. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text = read_all(file), *out = NULL;
    const char *line, *end, *s, *e, *vs, *ve;
    size_t out_len = 0;
    int in_section = 0, done = 0;
    FILE *f, *mem = open_memstream(&out, &out_len);
    for (line = text; line && *line; line = *end ? end + 1 : end) {
        end = strchr(line, '\n');
        if (!end) end = line + strlen(line);
        if (section_of(line, end, &s, &e)) {
            if (in_section && !done && value) {
                fprintf(mem, "%s=%s\r\n", key, value);
                done = 1;
            }
            in_section = same(s, e, section);
        } else if (in_section && !done && key_of(line, end, &s, &e, &vs, &ve) && same(s, e, key)) {
            if (value) fprintf(mem, "%s=%s\r\n", key, value);
            done = 1;
            continue;
        }
        fwrite(line, 1, end - line, mem);
        fputs(*end ? "\n" : "\r\n", mem);
    }
    if (!done && value) {
        if (!in_section) fprintf(mem, "[%s]\r\n", section);
        fprintf(mem, "%s=%s\r\n", key, value);
    }
    fclose(mem);
    free(text);
    f = fopen(file, "wb");
    if (f) {
        fwrite(out, 1, out_len, f);
        fclose(f);
    }
    free(out);
    return f != NULL;
}
