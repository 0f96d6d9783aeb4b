/*
 * Stand-in for kernel32.dll (the Windows API) as far as 002_ChangeSyohinAndPrice calls it
 * through Mod_Common.vb's DllImport/Declare: GetPrivateProfileString, with which the start
 * reads SystemInstall.ini and StartLogin.ini.  Mono maps "kernel32" / "KERNEL32.DLL" to this
 * library with the <dllmap> entries in the program's app.config.
 *
 * Strings arrive as UTF-8 (Mono marshals CharSet.Ansi/Auto strings and StringBuilder buffers
 * as UTF-8 on Linux); nSize is taken as the buffer size in bytes, so the value returned never
 * overruns the buffer and is never cut inside a UTF-8 sequence.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Windows paths: backslashes become slashes. */
static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t') s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

/* Copies src into buf (size bytes), cut on a UTF-8 boundary; returns the bytes copied. */
static int copy_out(char *buf, int size, const char *src)
{
    int n = (int)strlen(src);
    if (size <= 0) return 0;
    if (n > size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)src[n] & 0xC0) == 0x80) n--;
    }
    memcpy(buf, src, n);
    buf[n] = '\0';
    return n;
}

/* Finds [section] key=value in the file; returns a malloc'ed value or NULL. */
static char *ini_lookup(const char *file, const char *section, const char *key)
{
    char line[4096], *p, *eq, *found = NULL;
    int in_section = 0, first = 1;
    char *path = unix_path(file);
    FILE *fp = fopen(path, "r");
    free(path);
    if (!fp) return NULL;
    while (!found && fgets(line, sizeof line, fp)) {
        p = line;
        if (first && (unsigned char)p[0] == 0xEF && (unsigned char)p[1] == 0xBB && (unsigned char)p[2] == 0xBF)
            p += 3;
        first = 0;
        p = trim(p);
        if (*p == ';' || *p == '\0') continue;
        if (*p == '[') {
            char *end = strchr(p, ']');
            if (end) *end = '\0';
            in_section = strcasecmp(trim(p + 1), section) == 0;
            continue;
        }
        if (!in_section || !(eq = strchr(p, '='))) continue;
        *eq = '\0';
        if (strcasecmp(trim(p), key) == 0) {
            char *v = trim(eq + 1);
            size_t n = strlen(v);
            if (n >= 2 && (v[0] == '"' || v[0] == '\'') && v[n - 1] == v[0]) {
                v[n - 1] = '\0';
                v++;
            }
            found = strdup(v);
        }
    }
    fclose(fp);
    return found;
}

/* Section and key are given by every caller of the program. */
int GetPrivateProfileString(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                            char *lpReturnedString, int nSize, const char *lpFileName)
{
    char *value = NULL, *def;
    int n;
    if (lpAppName && lpKeyName && lpFileName)
        value = ini_lookup(lpFileName, lpAppName, lpKeyName);
    if (value) {
        n = copy_out(lpReturnedString, nSize, value);
        free(value);
        return n;
    }
    def = strdup(lpDefault ? lpDefault : "");
    n = copy_out(lpReturnedString, nSize, trim(def));
    free(def);
    return n;
}
