/* Stand-in for the two Windows kernel32 profile (INI file) calls the plug-in makes through
 * SafeNativeMethods, which don't exist under Mono: built into libkernel32.so beside the
 * assemblies. Sections and keys match without regard to case; a backslash in the file name is a
 * path separator. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *name)
{
    char *p = strdup(name);
    for (char *c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the file into an array of lines (without line ends); returns the count. */
static int read_lines(const char *path, char ***out)
{
    FILE *f = fopen(path, "rb");
    int n = 0, cap = 16;
    char **lines = malloc(cap * sizeof *lines);
    if (f) {
        char *line = NULL;
        size_t len = 0;
        ssize_t r;
        while ((r = getline(&line, &len, f)) >= 0) {
            while (r > 0 && (line[r - 1] == '\n' || line[r - 1] == '\r')) line[--r] = 0;
            if (n == cap) lines = realloc(lines, (cap *= 2) * sizeof *lines);
            lines[n++] = strdup(line);
        }
        free(line);
        fclose(f);
    }
    *out = lines;
    return n;
}

/* Section name of a "[name]" line, written into buf; 0 if the line is not a section header. */
static int section_of(const char *line, char *buf, size_t size)
{
    char tmp[1024];
    snprintf(tmp, sizeof tmp, "%s", line);
    char *t = trim(tmp);
    size_t l = strlen(t);
    if (l < 2 || t[0] != '[' || t[l - 1] != ']') return 0;
    t[l - 1] = 0;
    snprintf(buf, size, "%s", trim(t + 1));
    return 1;
}

/* Key of a "key=value" line (into buf) and a pointer to its value; NULL if none. */
static const char *key_of(const char *line, char *buf, size_t size)
{
    const char *eq = strchr(line, '=');
    if (!eq) return NULL;
    char tmp[1024];
    snprintf(tmp, sizeof tmp, "%.*s", (int)(eq - line), line);
    snprintf(buf, size, "%s", trim(tmp));
    return eq + 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    if (!ret || size <= 0) return 0;
    char *path = unix_path(file ? file : "");
    char **lines;
    int n = read_lines(path, &lines), in = 0, found = 0;
    char name[1024], value[2048];
    for (int i = 0; i < n && !found; i++) {
        if (section_of(lines[i], name, sizeof name)) {
            in = app && strcasecmp(name, app) == 0;
            continue;
        }
        const char *v = key_of(lines[i], name, sizeof name);
        if (in && v && key && strcasecmp(name, key) == 0) {
            snprintf(value, sizeof value, "%s", v);
            char *t = trim(value);
            size_t l = strlen(t);
            if (l >= 2 && ((t[0] == '"' && t[l - 1] == '"') || (t[0] == '\'' && t[l - 1] == '\''))) {
                t[l - 1] = 0;
                t++;
            }
            snprintf(ret, size, "%s", t);
            found = 1;
        }
    }
    if (!found) snprintf(ret, size, "%s", def ? def : "");
    for (int i = 0; i < n; i++) free(lines[i]);
    free(lines);
    free(path);
    return (int)strlen(ret);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file)
{
    if (!app || !file) return 0;
    char *path = unix_path(file);
    char **lines;
    int n = read_lines(path, &lines);
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f) {
        for (int i = 0; i < n; i++) free(lines[i]);
        free(lines);
        return 0;
    }
    int in = 0, done = 0;
    char name[1024];
    for (int i = 0; i < n; i++) {
        if (section_of(lines[i], name, sizeof name)) {
            if (in && !done && key && str) { fprintf(f, "%s=%s\r\n", key, str); done = 1; }
            in = strcasecmp(name, app) == 0;
            if (in && !key) continue;          /* a NULL key deletes the section */
        } else if (in) {
            if (!key) continue;
            if (key_of(lines[i], name, sizeof name) && strcasecmp(name, key) == 0) {
                if (str && !done) fprintf(f, "%s=%s\r\n", key, str);
                done = 1;                      /* a NULL string deletes the key */
                continue;
            }
        }
        fprintf(f, "%s\r\n", lines[i]);
    }
    if (key && str && !done) {
        if (!in) fprintf(f, "[%s]\r\n", app);
        fprintf(f, "%s=%s\r\n", key, str);
    }
    fclose(f);
    for (int i = 0; i < n; i++) free(lines[i]);
    free(lines);
    return 1;
}
