/* Stand-in for kernel32.dll's INI functions (a Windows DLL that Mono does not have): the two
   functions that ken2kerio and toolbox declare. Sections and keys match without regard to case,
   values are read trimmed and unquoted, the file name is taken as the programs pass it
   (backslashes, relative to the working folder). Strings are UTF-8, as Mono passes Ansi. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* The file name as this machine writes it: backslashes become slashes. */
static char *unix_path(const char *file, char *path)
{
    size_t i;
    for (i = 0; file[i] && i < 4095; i++) path[i] = file[i] == '\\' ? '/' : file[i];
    path[i] = 0;
    return path;
}

/* Reads the whole file as lines: every line is a malloc'd string without its line end. */
static char **read_lines(const char *file, int *count)
{
    char path[4096], line[4096], **lines = NULL;
    FILE *f = fopen(unix_path(file, path), "r");
    *count = 0;
    if (!f) return NULL;
    while (fgets(line, sizeof(line), f)) {
        line[strcspn(line, "\r\n")] = 0;
        lines = realloc(lines, (*count + 1) * sizeof(char *));
        lines[(*count)++] = strdup(line);
    }
    fclose(f);
    return lines;
}

/* Section name of a "[name]" line, or NULL for any other line. */
static char *section_of(char *line, char *buf)
{
    char *s = trim(strcpy(buf, line)), *e;
    if (*s != '[' || !(e = strchr(s, ']'))) return NULL;
    *e = 0;
    return trim(s + 1);
}

/* Key of a "key=value" line (the value in *value), or NULL. */
static char *key_of(char *line, char *buf, char **value)
{
    char *s = strcpy(buf, line), *eq = strchr(s, '=');
    if (!eq || *trim(s) == ';') return NULL;
    *eq = 0;
    *value = trim(eq + 1);
    return trim(s);
}

static void free_lines(char **lines, int count)
{
    while (count > 0) free(lines[--count]);
    free(lines);
}

/* Copies src into dst cut to nSize - 1 bytes on a character boundary; returns the characters copied. */
static unsigned int copy_out(char *dst, const char *src, unsigned int nSize)
{
    size_t n = strlen(src);
    unsigned int chars = 0, i;
    if (nSize == 0) return 0;
    if (n > nSize - 1) {
        n = nSize - 1;
        while (n > 0 && ((unsigned char)src[n] & 0xC0) == 0x80) n--;
    }
    memcpy(dst, src, n);
    dst[n] = 0;
    for (i = 0; i < n; i++)
        if (((unsigned char)src[i] & 0xC0) != 0x80) chars++;
    return chars;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int nSize, const char *file)
{
    char buf[4096], *sec, *k, *v, *found = NULL;
    int count, i, in = 0;
    char **lines = read_lines(file, &count);
    unsigned int n;
    for (i = 0; i < count && !found; i++) {
        if ((sec = section_of(lines[i], buf))) in = strcasecmp(sec, app) == 0;
        else if (in && (k = key_of(lines[i], buf, &v)) && strcasecmp(k, key) == 0) {
            size_t len = strlen(v);
            if (len >= 2 && (v[0] == '"' || v[0] == '\'') && v[len - 1] == v[0]) {
                v[len - 1] = 0;
                v++;
            }
            found = v;
        }
    }
    if (found) {
        n = copy_out(ret, found, nSize);
    } else {
        strcpy(buf, def ? def : "");
        n = copy_out(ret, trim(buf), nSize);
    }
    free_lines(lines, count);
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char buf[4096], path[4096], *sec, *k, *v;
    int count, i, in = 0, found_sec = 0, done = 0;
    char **lines = read_lines(file, &count);
    FILE *f = fopen(unix_path(file, path), "w");
    if (!f) {
        free_lines(lines, count);
        return 0;
    }
    for (i = 0; i <= count; i++) {
        /* the new key goes after the last line of its section, before the next section */
        int next = i == count || section_of(lines[i], buf) != NULL;
        if (in && next && !done && key && value) {
            fprintf(f, "%s=%s\r\n", key, value);
            done = 1;
        }
        if (i == count) break;
        if ((sec = section_of(lines[i], buf))) {
            in = strcasecmp(sec, app) == 0;
            if (in) found_sec = 1;
            if (in && !key) continue;
        } else if (in && !key) {
            continue;
        } else if (in && (k = key_of(lines[i], buf, &v)) && strcasecmp(k, key) == 0) {
            if (value && !done) fprintf(f, "%s=%s\r\n", k, value);
            done = 1;
            continue;
        }
        fprintf(f, "%s\r\n", lines[i]);
    }
    if (!found_sec && key && value) fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, value);
    fclose(f);
    free_lines(lines, count);
    return 1;
}
