/*
 * Stand-in for the two profile functions of Windows' kernel32.dll that GL_CommonVB6 declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA). Windows DLLs are not to be had here:
 * this is built into libkernel32.so, which Mono loads from beside the declaring assembly.
 * It reads and writes the real INI file: [section] lines and key=value lines, names compared
 * without case, spaces around names and values trimmed.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Cuts the spaces around s in place and returns its first non-space character. */
static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Reads the whole file into a null-terminated buffer; empty when it cannot be read. */
static char *read_all(const char *path, long *length)
{
    FILE *f = fopen(path, "rb");
    char *text;
    *length = 0;
    if (!f)
        return calloc(1, 1);
    fseek(f, 0, SEEK_END);
    *length = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(*length + 1);
    *length = (long)fread(text, 1, *length, f);
    text[*length] = '\0';
    fclose(f);
    return text;
}

/* If the line is "[name]", copies the trimmed name into out and returns 1. */
static int section_of(const char *line, char *out, size_t size)
{
    char copy[1024], *s = copy, *close;
    snprintf(copy, sizeof copy, "%s", line);
    s = trim(s);
    if (*s != '[' || !(close = strchr(s, ']')))
        return 0;
    *close = '\0';
    snprintf(out, size, "%s", trim(s + 1));
    return 1;
}

/* If the line is "key=value", copies the trimmed key and value and returns 1. */
static int entry_of(const char *line, char *key, char *value, size_t size)
{
    char copy[1024], *equal;
    snprintf(copy, sizeof copy, "%s", line);
    if (!(equal = strchr(copy, '=')))
        return 0;
    *equal = '\0';
    snprintf(key, size, "%s", trim(copy));
    snprintf(value, size, "%s", trim(equal + 1));
    return 1;
}

/* Copies the line that starts at p (without its line break) into out; returns the next line. */
static const char *next_line(const char *p, char *out, size_t size)
{
    size_t n = strcspn(p, "\r\n");
    snprintf(out, size, "%.*s", (int)(n < size ? n : size - 1), p);
    p += n;
    if (*p == '\r')
        p++;
    if (*p == '\n')
        p++;
    return p;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *deflt,
                             char *buffer, int size, const char *file)
{
    char line[1024], name[1024], k[1024], v[1024];
    const char *found = deflt;
    int in_section = 0;
    long length;
    char *text = read_all(file, &length);
    const char *p = text;
    int n;

    while (*p) {
        p = next_line(p, line, sizeof line);
        if (section_of(line, name, sizeof name))
            in_section = strcasecmp(name, section) == 0;
        else if (in_section && entry_of(line, k, v, sizeof k) && strcasecmp(k, key) == 0) {
            found = v;
            break;
        }
    }
    n = (int)strlen(found);
    if (n > size - 1)
        n = size - 1;
    memcpy(buffer, found, n);
    buffer[n] = '\0';
    free(text);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char line[1024], name[1024], k[1024], v[1024];
    long length;
    char *text = read_all(file, &length);
    const char *p, *start;
    /* insert_at: just after the last line of the section; -1 while the section isn't found */
    long insert_at = -1, replace_from = -1, replace_to = -1;
    int in_section = 0;
    FILE *f;

    for (p = text; *p;) {
        start = p;
        p = next_line(p, line, sizeof line);
        if (section_of(line, name, sizeof name)) {
            in_section = strcasecmp(name, section) == 0;
            if (in_section)
                insert_at = p - text;
        } else if (in_section) {
            if (entry_of(line, k, v, sizeof k) && strcasecmp(k, key) == 0) {
                replace_from = start - text;
                replace_to = p - text;
                break;
            }
            if (*trim(line))
                insert_at = p - text;
        }
    }

    f = fopen(file, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    /* a new key goes after its section's last line, or into a new section at the end */
    if (replace_from < 0)
        replace_from = replace_to = insert_at >= 0 ? insert_at : length;
    fwrite(text, 1, replace_from, f);
    if (replace_from > 0 && text[replace_from - 1] != '\n')
        fputs("\r\n", f);
    if (insert_at < 0)
        fprintf(f, "[%s]\r\n", section);
    fprintf(f, "%s=%s\r\n", key, value);
    fwrite(text + replace_to, 1, length - replace_to, f);
    free(text);
    return fclose(f) == 0;
}
