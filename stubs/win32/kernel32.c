/* Stand-in for the two INI functions of Windows' kernel32.dll that 002_cmv41 declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA). Mono loads this library in place of
 * kernel32 through the dllmap in the program's .config. Paths may use backslashes. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static void trim(char *s)
{
    size_t n = strlen(s);
    while (n && (s[n - 1] == '\n' || s[n - 1] == '\r' || s[n - 1] == ' ')) s[--n] = 0;
}

/* Copies the value of key in [section] (or the default) into buffer; returns its length. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    const char *value = def ? def : "";
    char line[4096], *found = NULL, *path = unix_path(file);
    FILE *f = fopen(path, "r");
    int in_section = 0;
    free(path);
    if (f) {
        while (!found && fgets(line, sizeof line, f)) {
            trim(line);
            if (line[0] == '[') {
                char *end = strchr(line, ']');
                if (end) *end = 0;
                in_section = strcasecmp(line + 1, section) == 0;
            } else if (in_section) {
                char *eq = strchr(line, '=');
                if (eq) {
                    *eq = 0;
                    if (strcasecmp(line, key) == 0) found = strdup(eq + 1);
                }
            }
        }
        fclose(f);
    }
    if (found) value = found;
    if (size > 0) {
        strncpy(buffer, value, size - 1);
        buffer[size - 1] = 0;
    }
    free(found);
    return size > 0 ? (int)strlen(buffer) : 0;
}

/* Sets key=value in [section], adding the section or the key when missing; returns 1 on success. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file), line[4096], copy[4096];
    FILE *in = fopen(path, "r");
    size_t cap = 1 << 16, len = 0;
    char *out = malloc(cap);
    int in_section = 0, seen_section = 0, written = 0;
    out[0] = 0;
#define ADD(s) do { size_t l = strlen(s); while (len + l + 1 > cap) out = realloc(out, cap *= 2); memcpy(out + len, s, l + 1); len += l; } while (0)
    while (in && fgets(line, sizeof line, in)) {
        strcpy(copy, line);
        trim(copy);
        if (copy[0] == '[') {
            if (in_section && !written) { ADD(key); ADD("="); ADD(value); ADD("\r\n"); written = 1; }
            char *end = strchr(copy, ']');
            if (end) *end = 0;
            in_section = strcasecmp(copy + 1, section) == 0;
            seen_section |= in_section;
        } else if (in_section && !written) {
            char *eq = strchr(copy, '=');
            if (eq) {
                *eq = 0;
                if (strcasecmp(copy, key) == 0) { ADD(key); ADD("="); ADD(value); ADD("\r\n"); written = 1; continue; }
            }
        }
        ADD(line);
    }
    if (in) fclose(in);
    if (!written) {
        if (!seen_section) { ADD("["); ADD(section); ADD("]\r\n"); }
        ADD(key); ADD("="); ADD(value); ADD("\r\n");
    }
    FILE *f = fopen(path, "w");
    free(path);
    if (!f) { free(out); return 0; }
    fputs(out, f);
    fclose(f);
    free(out);
    return 1;
}
