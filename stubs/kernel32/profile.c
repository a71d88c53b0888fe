/*
 * Stand-in for the two kernel32 profile functions that ValviZa's cConfig_Ini calls, for Mono on
 * Linux (mapped by a dllmap entry). Windows' INI rules: [sections] and keys match without case,
 * the default is returned when either is missing, the value is cut to the buffer, and a write
 * makes the file and the section when they are missing. Paths may use '\' as on Windows.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE_LEN 4096

static void unix_path(const char *src, char *dst, size_t size) {
    size_t i;
    for (i = 0; src[i] && i < size - 1; i++) dst[i] = src[i] == '\\' ? '/' : src[i];
    dst[i] = 0;
}

static char *trim(char *s) {
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

/* Reads the file into lines (without line ends); returns the count, -1 when it can't be read. */
static int read_lines(const char *file, char lines[][LINE_LEN]) {
    char path[LINE_LEN];
    FILE *f;
    int n = 0;
    unix_path(file, path, sizeof path);
    f = fopen(path, "r");
    if (!f) return -1;
    while (n < MAX_LINES && fgets(lines[n], LINE_LEN, f)) {
        lines[n][strcspn(lines[n], "\r\n")] = 0;
        n++;
    }
    fclose(f);
    return n;
}

/* Index of the [section] line, or -1. */
static int find_section(char lines[][LINE_LEN], int n, const char *section) {
    int i;
    for (i = 0; i < n; i++) {
        char copy[LINE_LEN], *t;
        strcpy(copy, lines[i]);
        t = trim(copy);
        if (*t == '[' && t[strlen(t) - 1] == ']') {
            t[strlen(t) - 1] = 0;
            if (strcasecmp(trim(t + 1), section) == 0) return i;
        }
    }
    return -1;
}

/* Index of the key's line inside the section that starts at sec, or -1; *end gets the line after
 * the section's last entry. */
static int find_key(char lines[][LINE_LEN], int n, int sec, const char *key, int *end) {
    int i;
    *end = sec + 1;
    for (i = sec + 1; i < n; i++) {
        char copy[LINE_LEN], *t, *eq;
        strcpy(copy, lines[i]);
        t = trim(copy);
        if (*t == '[') break;
        if (*t == 0 || *t == ';') continue;
        *end = i + 1;
        eq = strchr(t, '=');
        if (!eq) continue;
        *eq = 0;
        if (strcasecmp(trim(t), key) == 0) return i;
    }
    return -1;
}

static char (*alloc_lines(void))[LINE_LEN] { return malloc((size_t)(MAX_LINES + 2) * LINE_LEN); }

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buf,
                             int size, const char *file) {
    char (*lines)[LINE_LEN] = alloc_lines();
    const char *value = def ? def : "";
    char copy[LINE_LEN];
    int n, sec, line, end, len;
    if (!buf || size <= 0 || !lines) { free(lines); return 0; }
    n = read_lines(file, lines);
    sec = n > 0 && section ? find_section(lines, n, section) : -1;
    line = sec >= 0 && key ? find_key(lines, n, sec, key, &end) : -1;
    if (line >= 0) value = trim(strchr(lines[line], '=') + 1);
    strncpy(copy, value, LINE_LEN - 1);
    copy[LINE_LEN - 1] = 0;
    value = trim(copy);
    len = (int)strlen(value);
    if (len > size - 1) len = size - 1;
    memcpy(buf, value, (size_t)len);
    buf[len] = 0;
    free(lines);
    return len;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file) {
    char (*lines)[LINE_LEN] = alloc_lines();
    char path[LINE_LEN];
    int n, sec, line, end, i;
    FILE *f;
    if (!section || !key || !lines) { free(lines); return 0; }
    n = read_lines(file, lines);
    if (n < 0) n = 0;
    sec = find_section(lines, n, section);
    if (sec < 0) {
        snprintf(lines[n++], LINE_LEN, "[%s]", section);
        sec = n - 1;
    }
    line = find_key(lines, n, sec, key, &end);
    if (line < 0) {
        memmove(lines[end + 1], lines[end], (size_t)(n - end) * LINE_LEN);
        n++;
        line = end;
    }
    snprintf(lines[line], LINE_LEN, "%s=%s", key, value ? value : "");
    unix_path(file, path, sizeof path);
    f = fopen(path, "w");
    if (!f) { free(lines); return 0; }
    for (i = 0; i < n; i++) fprintf(f, "%s\r\n", lines[i]);
    fclose(f);
    free(lines);
    return 1;
}
