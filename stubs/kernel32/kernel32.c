/* Stand-in for the two INI functions of the Windows DLL kernel32 that Module_INI declares
   (GetPrivateProfileStringA, WritePrivateProfileStringA). Built as libkernel32.so beside the exe,
   where Mono loads it for "kernel32". Reads and writes real INI files. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *read_all(const char *path, long *len)
{
    char *p = unix_path(path), *buf;
    FILE *f = fopen(p, "rb");
    free(p);
    *len = 0;
    if (!f) return calloc(1, 1);
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len + 1);
    *len = (long)fread(buf, 1, *len, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

static void trim(const char **b, const char **e)
{
    while (*b < *e && isspace((unsigned char)**b)) (*b)++;
    while (*e > *b && isspace((unsigned char)(*e)[-1])) (*e)--;
}

/* Is [b,e) the header of section name? */
static int is_section(const char *b, const char *e, const char *name)
{
    trim(&b, &e);
    if (e - b < 2 || *b != '[' || e[-1] != ']') return 0;
    b++; e--;
    trim(&b, &e);
    return (size_t)(e - b) == strlen(name) && strncasecmp(b, name, e - b) == 0;
}

/* Is [b,e) the line of key? Sets *value to the text after '='. */
static int is_key(const char *b, const char *e, const char *key, const char **value)
{
    const char *eq = memchr(b, '=', e - b), *ke;
    if (!eq) return 0;
    ke = eq;
    trim(&b, &ke);
    if ((size_t)(ke - b) != strlen(key) || strncasecmp(b, key, ke - b) != 0) return 0;
    *value = eq + 1;
    return 1;
}

/* Finds the key in the section: *line_b/*line_e its line, *sec_end where the section ends. */
static int find_key(const char *buf, const char *section, const char *key,
                    const char **line_b, const char **line_e, const char **sec_end, int *has_section)
{
    const char *b = buf, *e, *value;
    int in = 0;
    *has_section = 0;
    *sec_end = NULL;
    while (*b) {
        e = strchr(b, '\n');
        if (!e) e = b + strlen(b);
        if (is_section(b, e, section)) { in = 1; *has_section = 1; *sec_end = *e ? e + 1 : e; }
        else if (in) {
            const char *tb = b, *te = e;
            trim(&tb, &te);
            if (tb < te && *tb == '[') in = 0;
            else {
                if (tb < te) *sec_end = *e ? e + 1 : e;
                if (is_key(b, e, key, &value)) { *line_b = b; *line_e = e; return 1; }
            }
        }
        b = *e ? e + 1 : e;
    }
    return 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *returned, int size, const char *file)
{
    long len;
    char *buf;
    const char *lb, *le, *se, *vb, *ve;
    int has, n;
    if (!returned || size <= 0) return 0;
    vb = def ? def : "";
    ve = vb + strlen(vb);
    buf = read_all(file, &len);
    if (section && key && find_key(buf, section, key, &lb, &le, &se, &has)) {
        is_key(lb, le, key, &vb);
        ve = le;
        trim(&vb, &ve);
        if (ve - vb >= 2 && (*vb == '"' || *vb == '\'') && ve[-1] == *vb) { vb++; ve--; }
    }
    n = (int)(ve - vb);
    if (n > size - 1) n = size - 1;
    memcpy(returned, vb, n);
    returned[n] = 0;
    free(buf);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    long len;
    char *buf, *path;
    const char *lb, *le, *se;
    int has;
    FILE *f;
    if (!section || !key || !value || !file) return 0;
    buf = read_all(file, &len);
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    if (!f) { free(buf); return 0; }
    if (find_key(buf, section, key, &lb, &le, &se, &has)) {
        fwrite(buf, 1, lb - buf, f);
        fprintf(f, "%s=%s", key, value);
        if (le > lb && le[-1] == '\r') fputc('\r', f);
        fputs(le, f);
    } else if (has) {
        fwrite(buf, 1, se - buf, f);
        if (se > buf && se[-1] != '\n') fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value);
        fputs(se, f);
    } else {
        fputs(buf, f);
        if (len > 0 && buf[len - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    }
    fclose(f);
    free(buf);
    return 1;
}
