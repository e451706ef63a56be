/*
 * Stand-in for the two INI functions of Windows' kernel32 that LanleVel's PMPointer declares
 * (GetPrivateProfileStringW, WritePrivateProfileStringW), built as libkernel32.so for Mono.
 * Mono hands the VB Declare's String parameters over as 8-bit strings and copies the returned
 * buffer back as 8-bit, so these take and fill char*. Section and key names match without regard
 * to case, and backslashes in the file name are read as '/'.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *copy = strdup(path), *c;
    for (c = copy; *c; c++)
        if (*c == '\\') *c = '/';
    return copy;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

/* Reads the file's lines, without their line ends; a missing file gives no lines. */
static char **read_lines(const char *path, int *count)
{
    char **lines = NULL, *line = NULL;
    size_t cap = 0;
    ssize_t len;
    FILE *f = fopen(path, "r");
    *count = 0;
    if (!f) return NULL;
    while ((len = getline(&line, &cap, f)) != -1) {
        while (len > 0 && (line[len - 1] == '\n' || line[len - 1] == '\r')) line[--len] = '\0';
        lines = realloc(lines, sizeof(char *) * (*count + 1));
        lines[(*count)++] = strdup(line);
    }
    free(line);
    fclose(f);
    return lines;
}

static void free_lines(char **lines, int count)
{
    while (count > 0) free(lines[--count]);
    free(lines);
}

/* Whether the line opens the named section. */
static int is_section(const char *line, const char *section)
{
    char *copy = strdup(line), *name = trim(copy), *close;
    int match = 0;
    if (*name == '[' && (close = strchr(name, ']'))) {
        *close = '\0';
        match = strcasecmp(trim(name + 1), section) == 0;
    }
    free(copy);
    return match;
}

static const char *skip_space(const char *line)
{
    while (isspace((unsigned char)*line)) line++;
    return line;
}

/* Whether the line starts a new section. */
static int is_header(const char *line)
{
    return *skip_space(line) == '[';
}

static int is_blank(const char *line)
{
    return *skip_space(line) == '\0';
}

/* The value of a "key=value" line for the named key, in a fresh string; NULL when it is another. */
static char *key_value(const char *line, const char *key)
{
    char *copy = strdup(line), *eq = strchr(copy, '='), *value = NULL;
    if (eq) {
        *eq = '\0';
        if (strcasecmp(trim(copy), key) == 0) value = strdup(trim(eq + 1));
    }
    free(copy);
    return value;
}

int GetPrivateProfileStringW(const char *section, const char *key, const char *def,
                             char *returned, int size, const char *file)
{
    char *path = unix_path(file), *found = NULL;
    int count, i, in_section = 0, len;
    char **lines = read_lines(path, &count);

    for (i = 0; i < count && !found; i++) {
        if (is_header(lines[i])) in_section = is_section(lines[i], section);
        else if (in_section) found = key_value(lines[i], key);
    }
    if (size <= 0) len = 0;
    else {
        len = (int)strlen(found ? found : def ? def : "");
        if (len > size - 1) len = size - 1;
        memcpy(returned, found ? found : def ? def : "", len);
        returned[len] = '\0';
    }
    free(found);
    free_lines(lines, count);
    free(path);
    return len;
}

int WritePrivateProfileStringW(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *path = unix_path(file), *old;
    int count, i, in_section = 0, section_at = -1, insert_at = -1, key_at = -1;
    char **lines = read_lines(path, &count);
    FILE *f;

    for (i = 0; i < count && key_at < 0; i++) {
        if (is_header(lines[i])) {
            in_section = is_section(lines[i], section);
            if (in_section && section_at < 0) section_at = insert_at = i;
        } else if (in_section) {
            if ((old = key_value(lines[i], key))) key_at = i;
            free(old);
            if (!is_blank(lines[i])) insert_at = i;
        }
    }

    f = fopen(path, "w");
    free(path);
    if (!f) {
        free_lines(lines, count);
        return 0;
    }
    for (i = 0; i < count; i++) {
        if (i == key_at) fprintf(f, "%s=%s\n", key, value);
        else fprintf(f, "%s\n", lines[i]);
        if (key_at < 0 && i == insert_at) fprintf(f, "%s=%s\n", key, value);
    }
    if (section_at < 0) fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    fclose(f);
    free_lines(lines, count);
    return 1;
}
