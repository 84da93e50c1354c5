/* Stand-in for the two kernel32.dll calls of Module1.vb: GetPrivateProfileStringA and
 * WritePrivateProfileStringA, on a real INI file. Built as libkernel32.so, which Mono loads for
 * Lib "kernel32". A backslash in the file name is taken as a path separator, as on Windows. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static void unix_path(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* Reads the whole file; NULL when it does not exist. */
static char *read_file(const char *name)
{
    char path[4096];
    unix_path(name, path, sizeof path);
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *s = malloc(n + 1);
    n = (long)fread(s, 1, n, f);
    s[n] = 0;
    fclose(f);
    return s;
}

/* Copies line [b, e) trimmed into out. */
static void trim(const char *b, const char *e, char *out, size_t n)
{
    while (b < e && isspace((unsigned char)*b)) b++;
    while (e > b && isspace((unsigned char)e[-1])) e--;
    size_t len = (size_t)(e - b) < n - 1 ? (size_t)(e - b) : n - 1;
    memcpy(out, b, len);
    out[len] = 0;
}

/* Finds key in section app of s. Returns the offset of the key's line, or -1, and sets *line_end
 * to the end of that line; *sect_end is the end of the section's last line, -1 when the section
 * is missing. */
static long find_key(const char *s, const char *app, const char *key, long *sect_end, long *line_end)
{
    int in = 0;
    long found = -1;
    const char *p = s;
    *sect_end = -1;
    while (*p) {
        const char *e = strchr(p, '\n');
        if (!e) e = p + strlen(p);
        char line[1024];
        trim(p, e, line, sizeof line);
        if (line[0] == '[') {
            char *c = strchr(line, ']');
            if (c) *c = 0;
            in = strcasecmp(line + 1, app) == 0;
        } else if (in) {
            char *eq = strchr(line, '=');
            if (eq && found < 0) {
                char name[1024];
                trim(line, eq, name, sizeof name);
                if (strcasecmp(name, key) == 0) {
                    found = p - s;
                    *line_end = *e ? e - s + 1 : e - s;
                }
            }
        }
        if (in)
            *sect_end = *e ? e - s + 1 : e - s;
        p = *e ? e + 1 : e;
    }
    return found;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    char value[1024] = "";
    long sect_end, line_end;
    char *s = read_file(file);
    long at = s ? find_key(s, app, key, &sect_end, &line_end) : -1;
    if (at >= 0)
        trim(strchr(s + at, '=') + 1, s + line_end, value, sizeof value);
    else if (def)
        trim(def, def + strlen(def), value, sizeof value);
    free(s);
    if (size <= 0)
        return 0;
    int n = (int)strlen(value);
    if (n > size - 1) n = size - 1;
    memcpy(buf, value, n);
    buf[n] = 0;
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char path[4096];
    long sect_end, line_end;
    char *s = read_file(file);
    if (!s) s = calloc(1, 1);
    long at = find_key(s, app, key, &sect_end, &line_end);
    unix_path(file, path, sizeof path);
    FILE *f = fopen(path, "wb");
    if (!f) {
        free(s);
        return 0;
    }
    if (at >= 0) {                      /* replace the key's line */
        fwrite(s, 1, at, f);
        fprintf(f, "%s=%s\r\n", key, value);
        fputs(s + line_end, f);
    } else if (sect_end >= 0) {         /* add the key at the end of its section */
        fwrite(s, 1, sect_end, f);
        if (sect_end > 0 && s[sect_end - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value);
        fputs(s + sect_end, f);
    } else {                            /* add the section at the end of the file */
        fputs(s, f);
        if (*s && s[strlen(s) - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, value);
    }
    fclose(f);
    free(s);
    return 1;
}
