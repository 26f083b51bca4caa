/*
 * Stand-in for the INI functions of Windows' kernel32.dll, which the project calls through
 * DllImport/Declare: GetPrivateProfileString (UTF-16 "W" and UTF-8 "A" forms, the way Mono
 * marshals CharSet.Unicode and CharSet.Ansi/Auto on Linux) and WritePrivateProfileString.
 * Mono maps "kernel32" here with a <dllmap> in the calling assembly's .config file.
 * Files are read and written as UTF-8 text; a path's backslashes stand for slashes.
 * Section and key names match without regard to case; values are trimmed and lose one pair of
 * enclosing quotes; lengths and nSize count characters as the managed caller does.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *read_file(const char *path)
{
    char *name = unix_path(path), *text = NULL;
    FILE *f = fopen(name, "rb");
    long size;
    free(name);
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    rewind(f);
    text = malloc(size + 1);
    text[fread(text, 1, size, f)] = 0;
    fclose(f);
    return text;
}

/* Cuts blanks from both ends of s in place. */
static char *trim(char *s)
{
    char *e = s + strlen(s);
    while (*s == ' ' || *s == '\t')
        s++;
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r'))
        *--e = 0;
    return s;
}

/* Splits the next line off *text, NUL-terminating it. */
static char *next_line(char **text)
{
    char *line = *text, *end = strchr(line, '\n');
    if (end) {
        *end = 0;
        *text = end + 1;
    } else
        *text = line + strlen(line);
    return line;
}

/* A "[name]" line gives name, any other line NULL (line is cut up). */
static char *section_name(char *line)
{
    char *end;
    line = trim(line);
    if (*line != '[' || !(end = strchr(line, ']')))
        return NULL;
    *end = 0;
    return trim(line + 1);
}

/* A "key=value" line gives key and sets *value, any other line NULL (line is cut up). */
static char *key_name(char *line, char **value)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return NULL;
    *eq = 0;
    *value = trim(eq + 1);
    return trim(line);
}

/* The value of key in section, as a new string, or NULL. */
static char *ini_get(const char *file, const char *section, const char *key)
{
    char *text = read_file(file), *rest = text, *found = NULL, *line, *name, *value;
    int inside = 0;
    while (text && !found && *rest) {
        line = next_line(&rest);
        if (*trim(line) == '[')
            inside = (name = section_name(line)) && !strcasecmp(name, section);
        else if (inside && (name = key_name(line, &value)) && !strcasecmp(name, key)) {
            size_t n = strlen(value);
            if (n >= 2 && (value[0] == '"' || value[0] == '\'') && value[n - 1] == value[0]) {
                value[n - 1] = 0;
                value++;
            }
            found = strdup(value);
        }
    }
    free(text);
    return found;
}

static int utf8_length(unsigned char c)
{
    return c < 0x80 ? 1 : c < 0xE0 ? 2 : c < 0xF0 ? 3 : 4;
}

/* Copies the value (or the default, less its trailing blanks) into buf, cut to size - 1
   characters and bytes; returns the number of UTF-16 characters copied, as the managed caller
   counts them. */
int GetPrivateProfileStringA(const char *section, const char *key,
    const char *def, char *buf, int size, const char *file)
{
    char *value;
    const char *src;
    size_t len, n = 0;
    int chars = 0;
    if (size <= 0)
        return 0;
    value = ini_get(file, section, key);
    src = value ? value : def ? def : "";
    len = strlen(src);
    if (!value)
        while (len > 0 && src[len - 1] == ' ')
            len--;
    while (n < len && n + utf8_length(src[n]) < (size_t)size) {
        chars += utf8_length(src[n]) == 4 ? 2 : 1;
        n += utf8_length(src[n]);
    }
    memcpy(buf, src, n);
    buf[n] = 0;
    free(value);
    return chars;
}

static char *to_utf8(const uint16_t *s)
{
    char *out, *o;
    size_t n = 0;
    if (!s)
        return NULL;
    while (s[n])
        n++;
    o = out = malloc(n * 3 + 1);
    for (; *s; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80)
            *o++ = c;
        else if (c < 0x800) {
            *o++ = 0xC0 | c >> 6;
            *o++ = 0x80 | (c & 0x3F);
        } else if (c < 0x10000) {
            *o++ = 0xE0 | c >> 12;
            *o++ = 0x80 | (c >> 6 & 0x3F);
            *o++ = 0x80 | (c & 0x3F);
        } else {
            *o++ = 0xF0 | c >> 18;
            *o++ = 0x80 | (c >> 12 & 0x3F);
            *o++ = 0x80 | (c >> 6 & 0x3F);
            *o++ = 0x80 | (c & 0x3F);
        }
    }
    *o = 0;
    return out;
}

/* The UTF-16 form: the same lookup, its result widened into buf. */
int GetPrivateProfileStringW(const uint16_t *section, const uint16_t *key,
    const uint16_t *def, uint16_t *buf, int size, const uint16_t *file)
{
    char *s = to_utf8(section), *k = to_utf8(key), *d = to_utf8(def), *f = to_utf8(file);
    char *value = malloc(size > 0 ? size * 4 : 1);
    const unsigned char *p = (const unsigned char *)value;
    int n = GetPrivateProfileStringA(s, k, d, value, size > 0 ? size * 4 : 0, f), i = 0;
    while (i < n && i < size - 1) {
        uint32_t c = *p < 0x80 ? *p : *p < 0xE0 ? *p & 0x1F : *p < 0xF0 ? *p & 0x0F : *p & 0x07;
        int more = utf8_length(*p++) - 1;
        while (more--)
            c = c << 6 | (*p++ & 0x3F);
        if (c >= 0x10000) {
            if (i + 1 >= size - 1)
                break;
            buf[i++] = 0xD800 + ((c - 0x10000) >> 10);
            c = 0xDC00 + ((c - 0x10000) & 0x3FF);
        }
        buf[i++] = c;
    }
    if (size > 0)
        buf[i] = 0;
    free(s);
    free(k);
    free(d);
    free(f);
    free(value);
    return i;
}

/* Writes a "key=value" line at at, moving the text from at to end along; returns the new end. */
static char *insert_entry(char *end, char *at, const char *key, const char *value)
{
    size_t n = strlen(key) + strlen(value) + 2;
    memmove(at + n, at, end - at);
    memcpy(at, key, strlen(key));
    at[strlen(key)] = '=';
    memcpy(at + strlen(key) + 1, value, strlen(value));
    at[n - 1] = '\n';
    return end + n;
}

/* Sets key in section to value: in place when the key is there (keeping its spelling), else as
   the last entry of its section, adding the section at the end of the file (made when missing).
   Returns nonzero once the file is written. Deleting (a NULL key or value) is not done here. */
int WritePrivateProfileStringA(const char *section, const char *key,
    const char *value, const char *file)
{
    char *text, *rest, *out, *o, *last = NULL, *path;
    int inside = 0, done = 0;
    FILE *f;
    if (!section || !key || !value)
        return 0;
    rest = text = read_file(file);
    o = out = malloc((text ? strlen(text) : 0) + strlen(section) + strlen(key) + strlen(value) + 8);
    while (text && *rest) {
        char *line = next_line(&rest), *copy = strdup(line), *name, *old;
        int replace = 0;
        if (!done && *trim(copy) == '[') {
            if (inside) {
                o = insert_entry(o, last, key, value);
                done = 1;
            }
            inside = (name = section_name(copy)) && !strcasecmp(name, section);
        } else if (inside && !done && (name = key_name(copy, &old)) && !strcasecmp(name, key)) {
            o = insert_entry(o, o, name, value);
            replace = done = 1;
        }
        free(copy);
        if (!replace)
            o += sprintf(o, "%s\n", line);
        if (*trim(line))
            last = o;
    }
    if (!done && inside)
        o = insert_entry(o, last, key, value);
    else if (!done) {
        o += sprintf(o, "[%s]\n", section);
        o = insert_entry(o, o, key, value);
    }
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    free(text);
    if (f) {
        fwrite(out, 1, o - out, f);
        fclose(f);
    }
    free(out);
    return f != NULL;
}
