/* Stand-in for the Windows kernel32 profile (INI file) functions and Sleep that the support
   application's VB parts declare (091 INIDatas, 082 Report, 019, 069, 024), and the performance
   counter that 072's Counter (the charts' stopwatch) declares. Mono resolves
   Lib "kernel32" to libkernel32.so beside the program; Counter's "KERNEL32" and "Kernel32.dll"
   are mapped to it by 072's App.config (Vallerix.Diagnostics.dll.config). Backslashes in paths are taken as '/'. */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <time.h>
#include <unistd.h>

static FILE *open_ini(const char *name, const char *mode)
{
    char path[4096];
    size_t i;
    if (name == NULL) return NULL;
    for (i = 0; name[i] && i < sizeof(path) - 1; i++) path[i] = name[i] == '\\' ? '/' : name[i];
    path[i] = 0;
    return fopen(path, mode);
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Calls back for each key=value line of the section; stops when it returns nonzero. */
static int each_line(const char *section, const char *file, int (*f)(char *line, void *ctx), void *ctx)
{
    char buf[4096];
    int in = 0, found = 0;
    FILE *fp = open_ini(file, "r");
    if (fp == NULL) return 0;
    while (fgets(buf, sizeof(buf), fp)) {
        char *l = trim(buf);
        if (*l == '[') {
            char *e = strchr(l, ']');
            if (e) *e = 0;
            in = strcasecmp(trim(l + 1), section) == 0;
            found |= in;
        } else if (in && *l && *l != ';' && f(l, ctx)) {
            break;
        }
    }
    fclose(fp);
    return found;
}

struct section_ctx { char *out; int size; int len; int full; };

static int add_line(char *line, void *p)
{
    struct section_ctx *c = p;
    int n = (int)strlen(line);
    if (c->len + n + 2 > c->size) return c->full = 1;
    memcpy(c->out + c->len, line, n + 1);
    c->len += n + 1;
    return 0;
}

int GetPrivateProfileSectionA(const char *app, char *out, int size, const char *file)
{
    struct section_ctx c = { out, size, 0, 0 };
    if (size < 2) return 0;
    each_line(app, file, add_line, &c);
    out[c.len] = 0;
    if (c.len == 0) out[1] = 0;
    /* As in Windows, a section that does not fit returns size - 2. */
    return c.full ? size - 2 : c.len;
}

struct key_ctx { const char *key; char *value; };

static int find_key(char *line, void *p)
{
    struct key_ctx *c = p;
    char *eq = strchr(line, '=');
    if (eq == NULL) return 0;
    *eq = 0;
    if (strcasecmp(trim(line), c->key) != 0) return 0;
    c->value = trim(eq + 1);
    return 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *out, int size, const char *file)
{
    char value[4096] = "";
    struct key_ctx c = { key, NULL };
    const char *v = def ? def : "";
    if (size < 1) return 0;
    if (app && key && each_line(app, file, find_key, &c) && c.value) v = strncpy(value, c.value, sizeof(value) - 1);
    strncpy(out, v, size - 1);
    out[size - 1] = 0;
    return (int)strlen(out);
}

void Sleep(int ms)
{
    usleep((useconds_t)ms * 1000);
}

/* The performance counter counts nanoseconds of the monotonic clock. */
int QueryPerformanceFrequency(long long *frequency)
{
    *frequency = 1000000000LL;
    return 1;
}

int QueryPerformanceCounter(long long *count)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    *count = (long long)t.tv_sec * 1000000000LL + t.tv_nsec;
    return 1;
}
