/*
 * Stand-in for Windows' kernel32.dll, which this machine lacks: the three functions that
 * MilkChk declares from it (CPrmAcs: GetPrivateProfileStringA, WritePrivateProfileStringA;
 * mdlTool and CComm: Sleep), doing their work on real INI files. Built into libkernel32.so,
 * which Mono finds for "kernel32" through LD_LIBRARY_PATH.
 * '\' is taken as a path separator, as on Windows. errno is what Err.LastDllError reads.
 */
#include <ctype.h>
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define MAX_LINES 4096
#define LINE_LEN 4096

typedef struct {
    int count;
    char *line[MAX_LINES];
} ini_t;

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* Reads the file's lines, without their ends. Returns 0, or -1 with errno set. */
static int ini_load(const char *file, ini_t *ini)
{
    char buf[LINE_LEN], *path = unix_path(file);
    FILE *f = fopen(path, "r");
    free(path);
    ini->count = 0;
    if (f == NULL)
        return -1;
    while (ini->count < MAX_LINES && fgets(buf, sizeof buf, f) != NULL) {
        buf[strcspn(buf, "\r\n")] = '\0';
        ini->line[ini->count++] = strdup(buf);
    }
    fclose(f);
    return 0;
}

static void ini_free(ini_t *ini)
{
    while (ini->count > 0)
        free(ini->line[--ini->count]);
}

/* The text between first and last (exclusive), blanks trimmed, into out. */
static void trimmed(const char *first, const char *last, char *out, size_t size)
{
    size_t n;
    while (first < last && isspace((unsigned char)*first))
        first++;
    while (last > first && isspace((unsigned char)last[-1]))
        last--;
    n = (size_t)(last - first) < size - 1 ? (size_t)(last - first) : size - 1;
    memcpy(out, first, n);
    out[n] = '\0';
}

/* Section name of a "[name]" line into name; 0 when the line is no section header. */
static int section_of(const char *line, char *name, size_t size)
{
    const char *open = line, *close;
    while (isspace((unsigned char)*open))
        open++;
    if (*open != '[' || (close = strchr(open, ']')) == NULL)
        return 0;
    trimmed(open + 1, close, name, size);
    return 1;
}

/* Key and value of a "key=value" line; 0 when the line holds no key. */
static int key_of(const char *line, char *key, char *value)
{
    const char *eq = strchr(line, '=');
    if (eq == NULL || line[strspn(line, " \t")] == ';')
        return 0;
    trimmed(line, eq, key, LINE_LEN);
    if (value != NULL)
        trimmed(eq + 1, eq + strlen(eq), value, LINE_LEN);
    return 1;
}

/* Index of the header line of section, or -1. */
static int find_section(ini_t *ini, const char *section)
{
    char name[LINE_LEN];
    int i;
    for (i = 0; i < ini->count; i++)
        if (section_of(ini->line[i], name, sizeof name) && strcasecmp(name, section) == 0)
            return i;
    return -1;
}

/* Index of the line after the last line of the section whose header is at sec. */
static int section_end(ini_t *ini, int sec)
{
    char name[LINE_LEN];
    int i = sec + 1;
    while (i < ini->count && !section_of(ini->line[i], name, sizeof name))
        i++;
    return i;
}

/* Index of key's line in the section whose header is at sec, or -1. */
static int find_key(ini_t *ini, int sec, const char *key)
{
    char name[LINE_LEN];
    int i, end = section_end(ini, sec);
    for (i = sec + 1; i < end; i++)
        if (key_of(ini->line[i], name, NULL) && strcasecmp(name, key) == 0)
            return i;
    return -1;
}

/* Appends item and its null to a list of size bytes; returns the new length. */
static int list_add(char *buf, int len, int size, const char *item)
{
    int n = (int)strlen(item);
    if (len + n + 2 > size)
        n = size - len - 2;
    if (n < 0)
        return len;
    memcpy(buf + len, item, (size_t)n);
    buf[len + n] = '\0';
    return len + n + 1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    char name[LINE_LEN], value[LINE_LEN];
    ini_t ini;
    int sec, i, len = 0, missing;

    if (size <= 0)
        return 0;
    missing = ini_load(file, &ini) != 0;
    if (section == NULL || key == NULL) {
        sec = section == NULL ? -1 : find_section(&ini, section);
        for (i = 0; i < ini.count && size > 1; i++) {
            if (section == NULL && section_of(ini.line[i], name, sizeof name))
                len = list_add(buf, len, size, name);
            else if (sec >= 0 && i > sec && i < section_end(&ini, sec)
                     && key_of(ini.line[i], name, NULL))
                len = list_add(buf, len, size, name);
        }
        buf[len] = '\0';
    } else {
        sec = find_section(&ini, section);
        i = sec < 0 ? -1 : find_key(&ini, sec, key);
        if (i >= 0)
            key_of(ini.line[i], name, value);
        else
            snprintf(value, sizeof value, "%s", def == NULL ? "" : def);
        snprintf(buf, (size_t)size, "%s", value);
        len = (int)strlen(buf);
    }
    ini_free(&ini);
    errno = missing ? ENOENT : 0;
    return len;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *path, line[LINE_LEN];
    ini_t ini;
    FILE *f;
    int sec, i, from, to, err;

    if (section == NULL) {
        errno = 0;
        return 0;
    }
    if (ini_load(file, &ini) != 0 && errno != ENOENT)
        return 0;
    sec = find_section(&ini, section);
    from = to = ini.count;
    line[0] = '\0';
    if (key == NULL) {
        if (sec >= 0) {
            from = sec;
            to = section_end(&ini, sec);
        }
    } else if (value == NULL) {
        if (sec >= 0 && (i = find_key(&ini, sec, key)) >= 0) {
            from = i;
            to = i + 1;
        }
    } else {
        snprintf(line, sizeof line, "%s=%s", key, value);
        if (sec >= 0 && (i = find_key(&ini, sec, key)) >= 0) {
            from = i;
            to = i + 1;
        } else if (sec >= 0) {
            /* a new key goes after the section's last line that is not blank */
            for (from = section_end(&ini, sec); from > sec + 1 && ini.line[from - 1][0] == '\0';)
                from--;
            to = from;
        }
    }

    path = unix_path(file);
    f = fopen(path, "w");
    free(path);
    if (f == NULL) {
        err = errno;
        ini_free(&ini);
        errno = err;
        return 0;
    }
    for (i = 0; i < from; i++)
        fprintf(f, "%s\r\n", ini.line[i]);
    if (line[0] != '\0') {
        if (sec < 0)
            fprintf(f, "[%s]\r\n", section);
        fprintf(f, "%s\r\n", line);
    }
    for (i = to; i < ini.count; i++)
        fprintf(f, "%s\r\n", ini.line[i]);
    err = fclose(f) == 0 ? 0 : errno;
    ini_free(&ini);
    errno = err;
    return err == 0;
}

void Sleep(int milliseconds)
{
    struct timespec ts;
    ts.tv_sec = milliseconds / 1000;
    ts.tv_nsec = (long)(milliseconds % 1000) * 1000000L;
    nanosleep(&ts, NULL);
}
