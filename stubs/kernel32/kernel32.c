/* Stand-in for the two profile (INI file) functions of Windows' kernel32.dll that basIniFile
   declares, which can't be had here. The build compiles it into libkernel32.so beside each
   program that runs basIniFile. Sections and keys are matched ignoring case; backslashes in the
   file name are path separators. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; size_t n; } Ini;

static char *unix_path(const char *file) {
    char *path = strdup(file), *c;
    for (c = path; *c; c++) if (*c == '\\') *c = '/';
    return path;
}

static void load(const char *file, Ini *ini) {
    char *path = unix_path(file), *buf = NULL;
    size_t cap = 0;
    FILE *f = fopen(path, "r");
    free(path);
    ini->line = NULL;
    ini->n = 0;
    if (!f) return;
    while (getline(&buf, &cap, f) >= 0) {
        buf[strcspn(buf, "\r\n")] = 0;
        ini->line = realloc(ini->line, (ini->n + 1) * sizeof *ini->line);
        ini->line[ini->n++] = strdup(buf);
    }
    free(buf);
    fclose(f);
}

static int save(const char *file, Ini *ini) {
    char *path = unix_path(file);
    FILE *f = fopen(path, "w");
    size_t i;
    free(path);
    for (i = 0; f && i < ini->n; i++) fprintf(f, "%s\n", ini->line[i]);
    return f && fclose(f) == 0;
}

static void release(Ini *ini) {
    while (ini->n) free(ini->line[--ini->n]);
    free(ini->line);
}

/* Copies s without its leading and trailing blanks, up to n characters. */
static char *trimmed(const char *s, size_t n) {
    while (n && isspace((unsigned char)*s)) s++, n--;
    while (n && isspace((unsigned char)s[n - 1])) n--;
    return strndup(s, n);
}

/* The name between the brackets of a section header, or NULL for any other line. */
static char *section_name(const char *line) {
    const char *s = line + strspn(line, " \t"), *e = strchr(s, ']');
    return *s == '[' && e ? trimmed(s + 1, e - s - 1) : NULL;
}

static int same(char *owned, const char *name) {
    int equal = owned && strcasecmp(owned, name) == 0;
    free(owned);
    return equal;
}

/* Index of the section's header line, or n when there is none. */
static size_t find_section(Ini *ini, const char *section) {
    size_t i = 0;
    while (i < ini->n && !same(section_name(ini->line[i]), section)) i++;
    return i;
}

/* Index of the first line after the section that starts at header. */
static size_t section_end(Ini *ini, size_t header) {
    size_t i = header + 1;
    char *name;
    while (i < ini->n && !(name = section_name(ini->line[i]))) i++;
    if (i < ini->n) free(name);
    return i;
}

/* Index of the key's line between from and end, or end when there is none. */
static size_t find_key(Ini *ini, size_t from, size_t end, const char *key) {
    for (; from < end; from++) {
        char *eq = strchr(ini->line[from], '=');
        if (eq && same(trimmed(ini->line[from], eq - ini->line[from]), key)) break;
    }
    return from;
}

static void remove_lines(Ini *ini, size_t from, size_t to) {
    size_t i;
    for (i = from; i < to; i++) free(ini->line[i]);
    memmove(ini->line + from, ini->line + to, (ini->n - to) * sizeof *ini->line);
    ini->n -= to - from;
}

static void insert_line(Ini *ini, size_t at, char *line) {
    ini->line = realloc(ini->line, (ini->n + 1) * sizeof *ini->line);
    memmove(ini->line + at + 1, ini->line + at, (ini->n - at) * sizeof *ini->line);
    ini->line[at] = line;
    ini->n++;
}

/* Copies the key's value, or the default when the key is missing, and returns the number of
   characters copied. The size and the count are 32-bit, as kernel32's DWORD. */
unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buf, unsigned int size, const char *file) {
    Ini ini;
    size_t h, e, k;
    char *value = strdup(def ? def : "");
    unsigned int n = 0;
    load(file, &ini);
    h = find_section(&ini, section ? section : "");
    if (h < ini.n && key) {
        e = section_end(&ini, h);
        k = find_key(&ini, h + 1, e, key);
        if (k < e) {
            char *eq = strchr(ini.line[k], '=') + 1;
            free(value);
            value = trimmed(eq, strlen(eq));
        }
    }
    if (size > 0) {
        n = strlen(value) < size - 1 ? (unsigned int)strlen(value) : size - 1;
        memcpy(buf, value, n);
        buf[n] = 0;
    }
    free(value);
    release(&ini);
    return n;
}

/* Writes the key, creating the file and section when needed; a null value removes the key and a
   null key name removes the whole section. Returns kernel32's 32-bit BOOL. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    Ini ini;
    size_t h, e, k;
    int ok;
    load(file, &ini);
    h = find_section(&ini, section);
    e = h < ini.n ? section_end(&ini, h) : ini.n;
    k = h < ini.n && key ? find_key(&ini, h + 1, e, key) : e;
    if (!key) {
        if (h < ini.n) remove_lines(&ini, h, e);
    } else if (!value) {
        if (k < e) remove_lines(&ini, k, k + 1);
    } else {
        char *line = malloc(strlen(key) + strlen(value) + 2);
        sprintf(line, "%s=%s", key, value);
        if (k < e) {
            free(ini.line[k]);
            ini.line[k] = line;
        } else {
            if (h == ini.n) {
                char *header = malloc(strlen(section) + 3);
                sprintf(header, "[%s]", section);
                insert_line(&ini, ini.n, header);
                e = ini.n;
            }
            insert_line(&ini, e, line);
        }
    }
    ok = save(file, &ini);
    release(&ini);
    return ok;
}
