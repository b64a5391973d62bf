/* Stand-in for Windows' kernel32 private-profile functions (GetPrivateProfileStringA,
 * WritePrivateProfileStringA), built as libkernel32.so so that Mono loads it for
 * Declare ... Lib "kernel32". It reads and writes real INI files; paths may use backslashes. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *unix_path(const char *p) {
    char *s = strdup(p), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the whole file; NULL when it cannot be opened. */
static char *read_all(const char *path) {
    FILE *f = fopen(path, "rb");
    long n;
    char *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = calloc(n + 1, 1);
    if (fread(buf, 1, n, f) != (size_t)n) n = 0;
    buf[n] = 0;
    fclose(f);
    return buf;
}

/* Is this line "[section]"? */
static int is_section(const char *line, const char *section) {
    char tmp[1024];
    const char *e;
    line = line + strspn(line, " \t");
    if (*line != '[' || !(e = strchr(line, ']'))) return -1;
    snprintf(tmp, sizeof tmp, "%.*s", (int)(e - line - 1), line + 1);
    return section && strcasecmp(trim(tmp), section) == 0;
}

/* Is this line "key=..."? Returns the value's start or NULL. */
static char *key_value(char *line, const char *key) {
    char *eq = strchr(line, '='), tmp[1024];
    if (!eq) return NULL;
    snprintf(tmp, sizeof tmp, "%.*s", (int)(eq - line), line);
    return strcasecmp(trim(tmp), key) == 0 ? eq + 1 : NULL;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *ret, int size, const char *file) {
    char *path = unix_path(file), *text = read_all(path), *line, *save = NULL, *val;
    const char *result = def ? def : "";
    int in = 0, n;
    if (text) {
        for (line = strtok_r(text, "\r\n", &save); line; line = strtok_r(NULL, "\r\n", &save)) {
            int s = is_section(line, app);
            if (s >= 0) { in = s; continue; }
            if (in && key && (val = key_value(line, key))) { result = trim(val); break; }
        }
    }
    n = (int)strlen(result);
    if (size <= 0) n = 0;
    else if (n > size - 1) n = size - 1;
    memcpy(ret, result, n);
    if (size > 0) ret[n] = 0;
    free(text);
    free(path);
    return n;
}

/* A NULL value deletes the key, a NULL key the whole section, as Windows does. */
int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file) {
    char *path = unix_path(file), *text = read_all(path), *line, *save = NULL;
    FILE *f = fopen(path, "w");
    int in = 0, done = 0;
    if (!f) { free(text); free(path); return 0; }
    for (line = text ? strtok_r(text, "\r\n", &save) : NULL; line; line = strtok_r(NULL, "\r\n", &save)) {
        int s = is_section(line, app);
        if (s >= 0) {
            if (in && !done && key && value) { fprintf(f, "%s=%s\n", key, value); done = 1; }
            in = s;
        } else if (in && (!key || key_value(line, key))) {
            if (key && value && !done) fprintf(f, "%s=%s\n", key, value);
            done = 1;
            continue;
        }
        if (!(in && !key)) fprintf(f, "%s\n", line);
    }
    if (!done && key && value) {
        if (!in) fprintf(f, "[%s]\n", app);
        fprintf(f, "%s=%s\n", key, value);
    }
    fclose(f);
    free(text);
    free(path);
    return 1;
}
