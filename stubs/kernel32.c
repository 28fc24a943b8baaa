/*
 * Stand-in for the two profile functions of Windows' kernel32.dll that IniFile calls, built into libkernel32.so.
 * An INI file is read as lines of "[section]" and "key=value"; section and key are found regardless of case.
 * Each call reads the whole file and a write rewrites it, so nothing is kept between calls.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    char **line;
    int count;
} Lines;

static void add_line(Lines *lines, int at, const char *text, size_t length)
{
    lines->line = realloc(lines->line, (lines->count + 1) * sizeof(char *));
    memmove(lines->line + at + 1, lines->line + at, (lines->count - at) * sizeof(char *));
    lines->line[at] = strndup(text, length);
    lines->count++;
}

/* Reads the file's lines without their line ends; a missing file has none. */
static Lines read_lines(const char *path)
{
    Lines lines = { NULL, 0 };
    char *text = NULL;
    size_t size = 0;
    FILE *file = fopen(path, "r");
    if (!file) return lines;
    while (getline(&text, &size, file) != -1)
        add_line(&lines, lines.count, text, strcspn(text, "\r\n"));
    free(text);
    fclose(file);
    return lines;
}

static void free_lines(Lines *lines)
{
    for (int i = 0; i < lines->count; i++) free(lines->line[i]);
    free(lines->line);
}

/* The line's first character that is not a blank. */
static char first_char(const char *line)
{
    return line[strspn(line, " \t")];
}

/* Compares the text from start to end, blanks around it left out, with name regardless of case. */
static int same_name(const char *start, const char *end, const char *name)
{
    while (start < end && isspace((unsigned char)*start)) start++;
    while (end > start && isspace((unsigned char)end[-1])) end--;
    return (size_t)(end - start) == strlen(name) && strncasecmp(start, name, end - start) == 0;
}

/* Returns the index of the section's "[name]" line, or -1. */
static int find_section(const Lines *lines, const char *section)
{
    for (int i = 0; i < lines->count; i++) {
        const char *start = strchr(lines->line[i], '['), *end = strchr(lines->line[i], ']');
        if (first_char(lines->line[i]) == '[' && end && end > start && same_name(start + 1, end, section)) return i;
    }
    return -1;
}

/* Returns the index of the key's line in the section that starts after header, or -1 and *end where the section ends. */
static int find_key(const Lines *lines, int header, const char *key, int *end)
{
    for (*end = header + 1; *end < lines->count && first_char(lines->line[*end]) != '['; (*end)++) {
        const char *equals = strchr(lines->line[*end], '=');
        if (equals && same_name(lines->line[*end], equals, key)) return *end;
    }
    return -1;
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *fallback,
                                     char *buffer, unsigned int size, const char *path)
{
    Lines lines = read_lines(path);
    int end, header = find_section(&lines, section);
    int found = header < 0 ? -1 : find_key(&lines, header, key, &end);
    const char *value = fallback ? fallback : "";
    size_t length;
    if (found >= 0) {
        value = strchr(lines.line[found], '=') + 1;
        while (isspace((unsigned char)*value)) value++;
    }
    length = strlen(value);
    while (length > 0 && isspace((unsigned char)value[length - 1])) length--;
    if (size == 0) length = 0;
    else if (length > size - 1) length = size - 1;
    if (size > 0) {
        memcpy(buffer, value, length);
        buffer[length] = '\0';
    }
    free_lines(&lines);
    return (unsigned int)length;
}

int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *path)
{
    Lines lines = read_lines(path);
    int end, header = find_section(&lines, section);
    int found = header < 0 ? -1 : find_key(&lines, header, key, &end);
    char *text;
    int length = asprintf(&text, "%s=%s", key, value);
    FILE *file;
    if (header < 0) {
        char *title;
        int title_length = asprintf(&title, "[%s]", section);
        add_line(&lines, lines.count, title, title_length);
        free(title);
        add_line(&lines, lines.count, text, length);
    } else if (found >= 0) {
        free(lines.line[found]);
        lines.line[found] = strdup(text);
    } else {
        /* The new key goes after the section's last line that is not blank. */
        while (end > header + 1 && first_char(lines.line[end - 1]) == '\0') end--;
        add_line(&lines, end, text, length);
    }
    free(text);
    file = fopen(path, "w");
    for (int i = 0; file && i < lines.count; i++) fprintf(file, "%s\n", lines.line[i]);
    free_lines(&lines);
    return file && fclose(file) == 0;
}
