/*
 * Stand-in for kernel32.dll's private-profile (INI file) functions, which do not exist outside
 * Windows. The updater's and the SDK's IniClass call them through a <dllmap dll="kernel32">.
 * They read and write real INI files with the Windows semantics the callers rely on: names are
 * case-insensitive, a null section or key lists the names, a null key deletes the section, a null
 * value deletes the key, the file is created on the first write, lines end with CR LF.
 */
#include <dirent.h>
#include <libgen.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

typedef struct { char **line; int n; } Ini;

/* Windows paths: backslashes become slashes; a missing file name is matched case-insensitively. */
static void ini_path(const char *file, char *out, size_t size)
{
    char dir[4096], name[4096];
    DIR *d;
    struct dirent *e;
    FILE *f;
    snprintf(out, size, "%s", file);
    for (char *p = out; *p; p++) if (*p == '\\') *p = '/';
    if ((f = fopen(out, "rb")) != NULL) { fclose(f); return; }
    snprintf(dir, sizeof dir, "%s", out);
    snprintf(name, sizeof name, "%s", out);
    const char *dn = dirname(dir), *bn = basename(name);
    if ((d = opendir(dn)) == NULL) return;
    while ((e = readdir(d)) != NULL)
        if (strcasecmp(e->d_name, bn) == 0) { snprintf(out, size, "%s/%s", dn, e->d_name); break; }
    closedir(d);
}

static void ini_load(const char *file, Ini *ini)
{
    char path[4096], buf[8192];
    FILE *f;
    ini->line = NULL; ini->n = 0;
    ini_path(file, path, sizeof path);
    if ((f = fopen(path, "rb")) == NULL) return;
    while (fgets(buf, sizeof buf, f)) {
        size_t l = strlen(buf);
        while (l && (buf[l - 1] == '\n' || buf[l - 1] == '\r')) buf[--l] = 0;
        ini->line = realloc(ini->line, sizeof(char *) * (ini->n + 1));
        ini->line[ini->n++] = strdup(buf);
    }
    fclose(f);
}

static int ini_save(const char *file, Ini *ini)
{
    char path[4096];
    FILE *f;
    ini_path(file, path, sizeof path);
    if ((f = fopen(path, "wb")) == NULL) return 0;
    for (int i = 0; i < ini->n; i++) fprintf(f, "%s\r\n", ini->line[i]);
    fclose(f);
    return 1;
}

static void ini_free(Ini *ini)
{
    for (int i = 0; i < ini->n; i++) free(ini->line[i]);
    free(ini->line);
}

/* Copies the text between s and e (exclusive) into out, trimmed of blanks. */
static void trim_copy(const char *s, const char *e, char *out, size_t size)
{
    while (s < e && isspace((unsigned char)*s)) s++;
    while (e > s && isspace((unsigned char)e[-1])) e--;
    size_t l = (size_t)(e - s) < size - 1 ? (size_t)(e - s) : size - 1;
    memcpy(out, s, l);
    out[l] = 0;
}

/* The section's name when the line is a section header, else NULL. */
static const char *section_name(const char *line, char *out, size_t size)
{
    const char *s = line, *e;
    while (isspace((unsigned char)*s)) s++;
    if (*s != '[' || (e = strchr(s, ']')) == NULL) return NULL;
    trim_copy(s + 1, e, out, size);
    return out;
}

/* The key of an entry line (NULL for blank and comment lines); *value points after its '='. */
static const char *key_name(const char *line, char *out, size_t size, const char **value)
{
    const char *s = line, *eq = strchr(line, '=');
    while (isspace((unsigned char)*s)) s++;
    if (*s == 0 || *s == ';') return NULL;
    trim_copy(s, eq ? eq : s + strlen(s), out, size);
    if (value) *value = eq ? eq + 1 : s + strlen(s);
    return out;
}

/* Index of the section header line, or -1; *end gets the index after its last line. */
static int find_section(Ini *ini, const char *app, int *end)
{
    char name[1024];
    for (int i = 0; i < ini->n; i++) {
        if (!section_name(ini->line[i], name, sizeof name) || strcasecmp(name, app) != 0) continue;
        int j = i + 1;
        while (j < ini->n && !section_name(ini->line[j], name, sizeof name)) j++;
        *end = j;
        return i;
    }
    return -1;
}

static int find_key(Ini *ini, int start, int end, const char *key, const char **value)
{
    char name[1024];
    for (int i = start + 1; i < end; i++)
        if (key_name(ini->line[i], name, sizeof name, value) && strcasecmp(name, key) == 0) return i;
    return -1;
}

static void insert_line(Ini *ini, int at, const char *text)
{
    ini->line = realloc(ini->line, sizeof(char *) * (ini->n + 1));
    memmove(ini->line + at + 1, ini->line + at, sizeof(char *) * (ini->n - at));
    ini->line[at] = strdup(text);
    ini->n++;
}

static void remove_lines(Ini *ini, int from, int to)
{
    for (int i = from; i < to; i++) free(ini->line[i]);
    memmove(ini->line + from, ini->line + to, sizeof(char *) * (ini->n - to));
    ini->n -= to - from;
}

/* Appends a name and its NUL to a double-NUL list; returns the new length, or -1 when full. */
static int list_add(char *buf, int size, int len, const char *name)
{
    int l = (int)strlen(name);
    if (len + l + 2 > size) return -1;
    memcpy(buf + len, name, l + 1);
    return len + l + 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    Ini ini;
    char name[1024];
    const char *value;
    int len = 0, end, sec, full = 0;
    if (buf == NULL || size <= 0) return 0;
    ini_load(file, &ini);
    if (app == NULL || key == NULL) {
        sec = app ? find_section(&ini, app, &end) : -1;
        for (int i = app ? sec + 1 : 0; !full && (app ? sec >= 0 && i < end : i < ini.n); i++) {
            const char *n = app ? key_name(ini.line[i], name, sizeof name, NULL) : section_name(ini.line[i], name, sizeof name);
            int l = n ? list_add(buf, size, len, n) : len;
            if (l < 0) full = 1; else len = l;
        }
        if (size >= 2) buf[len] = 0, buf[len + 1] = 0; else buf[0] = 0;
        ini_free(&ini);
        return full ? size - 2 : len;
    }
    sec = find_section(&ini, app, &end);
    int k = sec >= 0 ? find_key(&ini, sec, end, key, &value) : -1;
    if (k >= 0) {
        const char *e = value + strlen(value);
        trim_copy(value, e, name, sizeof name);
        size_t l = strlen(name);
        if (l >= 2 && (name[0] == '"' || name[0] == '\'') && name[l - 1] == name[0]) {
            memmove(name, name + 1, l - 2);
            name[l - 2] = 0;
        }
        value = name;
    } else value = def ? def : "";
    len = (int)strlen(value) < size - 1 ? (int)strlen(value) : size - 1;
    memcpy(buf, value, len);
    buf[len] = 0;
    ini_free(&ini);
    return len;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file)
{
    Ini ini;
    char line[8192];
    int end, sec, k, ok;
    if (app == NULL) return 1;
    ini_load(file, &ini);
    sec = find_section(&ini, app, &end);
    if (key == NULL) {
        if (sec >= 0) remove_lines(&ini, sec, end);
    } else if ((k = sec >= 0 ? find_key(&ini, sec, end, key, NULL) : -1) >= 0) {
        if (str == NULL) remove_lines(&ini, k, k + 1);
        else { snprintf(line, sizeof line, "%s=%s", key, str); free(ini.line[k]); ini.line[k] = strdup(line); }
    } else if (str != NULL) {
        if (sec < 0) {
            snprintf(line, sizeof line, "[%s]", app);
            insert_line(&ini, ini.n, line);
            sec = ini.n - 1;
            end = ini.n;
        }
        while (end > sec + 1 && ini.line[end - 1][0] == 0) end--;
        snprintf(line, sizeof line, "%s=%s", key, str);
        insert_line(&ini, end, line);
    }
    ok = ini_save(file, &ini);
    ini_free(&ini);
    return ok;
}

/* Replaces the section's entries with a list of "key=value" strings, each ended by a NUL. */
int WritePrivateProfileSectionA(const char *app, const char *list, const char *file)
{
    Ini ini;
    char line[1024];
    int end, sec, ok;
    if (app == NULL) return 0;
    ini_load(file, &ini);
    sec = find_section(&ini, app, &end);
    if (sec < 0) {
        snprintf(line, sizeof line, "[%s]", app);
        insert_line(&ini, ini.n, line);
        sec = ini.n - 1;
        end = ini.n;
    }
    remove_lines(&ini, sec + 1, end);
    for (const char *p = list; p && *p; p += strlen(p) + 1) insert_line(&ini, ++sec, p);
    ok = ini_save(file, &ini);
    ini_free(&ini);
    return ok;
}
