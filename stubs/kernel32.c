/* Stand-in for kernel32.dll: the profile calls that IniFile.vb declares (GetPrivateProfileString,
 * WritePrivateProfileString), reading and writing real INI files. A path may hold backslashes: they
 * are taken as '/'. IniFile declares CharSet.Ansi, which Mono marshals as UTF-8, so sizes and the
 * returned length count bytes, as the Windows "A" calls do. Section and key names match without
 * regard to case; blanks around names and values are ignored. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Opens the file named with '\\' or '/' between its folders. */
static FILE *ini_open(const char *file, const char *mode)
{
    char *path = strdup(file), *c;
    FILE *f;

    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    f = fopen(path, mode);
    free(path);
    return f;
}

/* The whole file with a terminating NUL, or NULL when it cannot be read. */
static char *ini_load(const char *file)
{
    FILE *f = ini_open(file, "rb");
    char *text = NULL;
    long n;

    if (f == NULL)
        return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (n = ftell(f)) >= 0 && fseek(f, 0, SEEK_SET) == 0
        && (text = malloc(n + 1)) != NULL)
        text[fread(text, 1, n, f)] = '\0';
    fclose(f);
    return text;
}

/* Narrows [*s, *s + *n) to its part without surrounding blanks. */
static void ini_trim(const char **s, size_t *n)
{
    while (*n > 0 && (**s == ' ' || **s == '\t'))
        (*s)++, (*n)--;
    while (*n > 0 && ((*s)[*n - 1] == ' ' || (*s)[*n - 1] == '\t' || (*s)[*n - 1] == '\r'))
        (*n)--;
}

static int ini_same(const char *s, size_t n, const char *name)
{
    return strlen(name) == n && strncasecmp(s, name, n) == 0;
}

/* Where the lines of one file hold a section and a key (offsets into the text). */
struct ini_place {
    long sec_start, sec_end;  /* the section's header line up to the next header; -1: no section */
    long key_start, key_end;  /* the key's line with its newline; -1: no key */
    long insert;              /* after the section's last non-blank line */
    const char *value;        /* the key's value, and its length */
    size_t value_len;
};

static void ini_find(const char *text, const char *section, const char *key, struct ini_place *pl)
{
    const char *p = text, *e, *s, *eq;
    size_t n;
    int inside = 0;

    pl->sec_start = pl->sec_end = pl->key_start = pl->key_end = pl->insert = -1;
    for (; *p; p = e) {
        e = strchr(p, '\n');
        e = e ? e + 1 : p + strlen(p);
        s = p;
        n = e - p - (e[-1] == '\n');
        ini_trim(&s, &n);
        if (n > 0 && *s == '[') {
            if (inside)
                pl->sec_end = p - text;
            inside = 0;
            if (pl->sec_start < 0) {
                eq = memchr(s, ']', n);
                n = (eq ? eq : s + n) - s - 1;
                s++;
                ini_trim(&s, &n);
                if (ini_same(s, n, section))
                    inside = 1, pl->sec_start = p - text, pl->insert = e - text;
            }
        } else if (inside && n > 0) {
            pl->insert = e - text;
            eq = memchr(s, '=', n);
            if (eq != NULL && pl->key_start < 0 && key != NULL) {
                size_t kn = eq - s;
                const char *k = s;
                ini_trim(&k, &kn);
                if (ini_same(k, kn, key)) {
                    pl->key_start = p - text, pl->key_end = e - text;
                    pl->value = eq + 1, pl->value_len = s + n - eq - 1;
                    ini_trim(&pl->value, &pl->value_len);
                }
            }
        }
    }
    if (inside)
        pl->sec_end = p - text;
}

/* Copies the key's value, or the default when the file, the section or the key is missing, into
 * data (at most dataSize - 1 bytes, cut at a character's start) and returns the bytes copied. */
int GetPrivateProfileString(const char *section, const char *key, const char *defaultValue,
                            char *data, int dataSize, const char *fileName)
{
    char *text = (section && key && fileName) ? ini_load(fileName) : NULL;
    const char *value = defaultValue ? defaultValue : "";
    size_t n = strlen(value);
    struct ini_place pl;

    if (text != NULL) {
        ini_find(text, section, key, &pl);
        if (pl.key_start >= 0)
            value = pl.value, n = pl.value_len;
    }
    if (data == NULL || dataSize <= 0) {
        free(text);
        return 0;
    }
    if (n > (size_t)dataSize - 1) {
        n = dataSize - 1;
        while (n > 0 && ((unsigned char)value[n] & 0xC0) == 0x80)
            n--;
    }
    memcpy(data, value, n);
    data[n] = '\0';
    free(text);
    return (int)n;
}

/* Sets key=data in the section, adding the key, the section or the file as needed; a NULL data
 * deletes the key, a NULL key the whole section. Returns nonzero on success. */
int WritePrivateProfileString(const char *section, const char *key, const char *data, const char *filename)
{
    char *text;
    struct ini_place pl;
    long cut_start, cut_end;
    size_t len;
    FILE *f;
    int ok;

    if (section == NULL || filename == NULL)
        return 0;
    text = ini_load(filename);
    if (text == NULL)
        text = strdup("");
    len = strlen(text);
    ini_find(text, section, key, &pl);
    if (key == NULL || data == NULL) {
        cut_start = key == NULL ? pl.sec_start : pl.key_start;
        cut_end = key == NULL ? pl.sec_end : pl.key_end;
        if (cut_start < 0) {
            free(text);
            return 1;
        }
    } else if (pl.key_start >= 0) {
        cut_start = pl.key_start, cut_end = pl.key_end;
    } else {
        cut_start = cut_end = pl.sec_start >= 0 ? pl.insert : (long)len;
    }

    f = ini_open(filename, "wb");
    if (f == NULL) {
        free(text);
        return 0;
    }
    fwrite(text, 1, cut_start, f);
    if (key != NULL && data != NULL) {
        if (cut_start > 0 && text[cut_start - 1] != '\n')
            fputc('\n', f);
        if (pl.sec_start < 0)
            fprintf(f, "[%s]\n", section);
        fprintf(f, "%s=%s\n", key, data);
    }
    fwrite(text + cut_end, 1, len - cut_end, f);
    ok = ferror(f) == 0;
    ok = (fclose(f) == 0) && ok;
    free(text);
    return ok;
}
