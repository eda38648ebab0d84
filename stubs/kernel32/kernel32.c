/*
 * Stand-in for the two INI entry points of Windows' kernel32 that INIAccess declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA). Mono loads it as libkernel32.so
 * from the program's folder. It reads and writes the INI file for real: sections and keys
 * are matched without case and without surrounding blanks, a Nothing key (or section)
 * lists the keys (or sections) null-separated, a Nothing value deletes the key and a
 * Nothing key deletes the section. Backslashes in the path are read as '/'.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAXLINES 4096

typedef struct { char *lines[MAXLINES]; int n; } ini_t;

static char *path_of(const char *file) {
    char *p = strdup(file);
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    /* "//" left where a folder already ended in '/' is harmless on Linux. */
    return p;
}

static void load(ini_t *ini, const char *file) {
    char *p = path_of(file), buf[4096];
    FILE *f = fopen(p, "r");
    ini->n = 0;
    free(p);
    if (!f) return;
    while (ini->n < MAXLINES && fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        ini->lines[ini->n++] = strdup(buf);
    }
    fclose(f);
}

static int save(ini_t *ini, const char *file) {
    char *p = path_of(file);
    FILE *f = fopen(p, "w");
    free(p);
    if (!f) return 0;
    for (int i = 0; i < ini->n; i++) fprintf(f, "%s\n", ini->lines[i]);
    fclose(f);
    return 1;
}

static void release(ini_t *ini) {
    for (int i = 0; i < ini->n; i++) free(ini->lines[i]);
    ini->n = 0;
}

/* Copies s without its surrounding blanks into out (size len). */
static void trimmed(const char *s, size_t n, char *out, size_t len) {
    while (n && isspace((unsigned char)*s)) { s++; n--; }
    while (n && isspace((unsigned char)s[n - 1])) n--;
    if (n >= len) n = len - 1;
    memcpy(out, s, n);
    out[n] = 0;
}

/* Name of the section this line opens, or 0. */
static int section_name(const char *line, char *out, size_t len) {
    const char *s = line, *e;
    while (isspace((unsigned char)*s)) s++;
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    trimmed(s + 1, (size_t)(e - s - 1), out, len);
    return 1;
}

/* Key and value of a "key=value" line, or 0. */
static int key_value(const char *line, char *key, char *val, size_t len) {
    const char *eq = strchr(line, '=');
    char tmp[1024];
    trimmed(line, eq ? (size_t)(eq - line) : strlen(line), tmp, sizeof tmp);
    if (!eq || !*tmp || *tmp == ';' || *tmp == '[') return 0;
    strcpy(key, tmp);
    trimmed(eq + 1, strlen(eq + 1), val, len);
    size_t n = strlen(val);
    if (n >= 2 && (val[0] == '"' || val[0] == '\'') && val[n - 1] == val[0]) {
        memmove(val, val + 1, n - 2);
        val[n - 2] = 0;
    }
    return 1;
}

static int same(const char *a, const char *b) {
    char x[1024], y[1024];
    trimmed(a, strlen(a), x, sizeof x);
    trimmed(b, strlen(b), y, sizeof y);
    return strcasecmp(x, y) == 0;
}

/* Appends a null-terminated name to a null-separated list, as far as it fits. */
static void append(char *buf, unsigned size, unsigned *used, const char *name) {
    size_t n = strlen(name);
    if (size < 2 || *used + n + 2 > size) return;
    memcpy(buf + *used, name, n + 1);
    *used += (unsigned)n + 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *buf, unsigned size, const char *file) {
    ini_t ini;
    char sec[1024], k[1024], v[4096];
    int inside = 0, found = 0;
    unsigned used = 0;
    if (!buf || size == 0) return 0;
    buf[0] = 0;
    load(&ini, file);
    for (int i = 0; i < ini.n && !found; i++) {
        if (section_name(ini.lines[i], sec, sizeof sec)) {
            if (!app) append(buf, size, &used, sec);
            inside = app && same(sec, app);
        } else if (inside && key_value(ini.lines[i], k, v, sizeof v)) {
            if (!key) append(buf, size, &used, k);
            else if (same(k, key)) {
                strncpy(buf, v, size - 1);
                buf[size - 1] = 0;
                found = 1;
            }
        }
    }
    release(&ini);
    if (!app || !key) {
        buf[used] = 0;
        return used ? (int)used - 1 : 0;
    }
    if (!found) {
        trimmed(def ? def : "", def ? strlen(def) : 0, v, sizeof v);
        strncpy(buf, v, size - 1);
        buf[size - 1] = 0;
    }
    return (int)strlen(buf);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value,
                               const char *file) {
    ini_t ini;
    char sec[1024], k[1024], v[4096], line[8192];
    int start = -1, end = -1, at = -1, ok;
    if (!app) return 0;
    load(&ini, file);
    for (int i = 0; i < ini.n; i++) {
        if (section_name(ini.lines[i], sec, sizeof sec)) {
            if (start >= 0 && end < 0) end = i;
            if (start < 0 && same(sec, app)) start = i;
        } else if (start >= 0 && end < 0 && key && at < 0 &&
                   key_value(ini.lines[i], k, v, sizeof v) && same(k, key)) {
            at = i;
        }
    }
    if (start >= 0 && end < 0) end = ini.n;
    trimmed(key ? key : "", key ? strlen(key) : 0, k, sizeof k);
    if (key && value) snprintf(line, sizeof line, "%s=%s", k, value);
    if (!key) {                                   /* delete the section */
        if (start >= 0) {
            for (int i = start; i < end; i++) free(ini.lines[i]);
            memmove(&ini.lines[start], &ini.lines[end], (size_t)(ini.n - end) * sizeof(char *));
            ini.n -= end - start;
        }
    } else if (!value) {                          /* delete the key */
        if (at >= 0) {
            free(ini.lines[at]);
            memmove(&ini.lines[at], &ini.lines[at + 1], (size_t)(ini.n - at - 1) * sizeof(char *));
            ini.n--;
        }
    } else if (at >= 0) {                         /* replace the value */
        free(ini.lines[at]);
        ini.lines[at] = strdup(line);
    } else if (ini.n + 2 < MAXLINES) {
        if (start < 0) {                          /* new section at the end */
            snprintf(sec, sizeof sec, "[%s]", app);
            ini.lines[ini.n++] = strdup(sec);
            end = ini.n;
        }
        while (end > start + 1 && ini.lines[end - 1][strspn(ini.lines[end - 1], " \t")] == 0) end--;
        memmove(&ini.lines[end + 1], &ini.lines[end], (size_t)(ini.n - end) * sizeof(char *));
        ini.lines[end] = strdup(line);
        ini.n++;
    }
    ok = save(&ini, file);
    release(&ini);
    return ok;
}
