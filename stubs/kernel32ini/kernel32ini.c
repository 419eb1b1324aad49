/*
 * STAND-IN for the Windows INI API of kernel32.dll (GetPrivateProfileString and
 * WritePrivateProfileString), which Linux lacks. Mono reaches it through the dllmap of
 * kernel32.dll in LanroNor.dll.config. Only what Gestione_File_Ini.Ges_INI calls:
 * [group] headers and key=value lines, names compared without case, '\' in file names
 * taken as the folder separator.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define LINE_MAX_LEN 4096

static char *unix_path(const char *name)
{
    char *path = strdup(name), *c;
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    return path;
}

/* Trims the line in place and returns its first character that is not a space. */
static char *trim(char *text)
{
    char *end = text + strlen(text);
    while (end > text && isspace((unsigned char)end[-1]))
        *--end = '\0';
    while (isspace((unsigned char)*text))
        text++;
    return text;
}

/* Is the trimmed line the header of group? */
static int is_group(char *line, const char *group)
{
    size_t len = strlen(line);
    if (line[0] != '[' || line[len - 1] != ']')
        return 0;
    line[len - 1] = '\0';
    int same = strcasecmp(trim(line + 1), group) == 0;
    line[len - 1] = ']';
    return same;
}

/* The value of the trimmed line when it sets key, else NULL. */
static char *value_of(char *line, const char *key)
{
    char *equals = strchr(line, '=');
    if (equals == NULL)
        return NULL;
    *equals = '\0';
    int same = strcasecmp(trim(line), key) == 0;
    *equals = '=';
    return same ? trim(equals + 1) : NULL;
}

int GetPrivateProfileString(const char *group, const char *key, const char *fallback,
                            char *buffer, int size, const char *file_name)
{
    char line[LINE_MAX_LEN], *path = unix_path(file_name);
    FILE *file = fopen(path, "r");
    const char *value = fallback;
    int in_group = 0, copied = 0;
    char found[LINE_MAX_LEN];

    free(path);
    if (file != NULL) {
        while (fgets(line, sizeof line, file) != NULL) {
            char *text = trim(line), *v;
            if (text[0] == '[')
                in_group = is_group(text, group);
            else if (in_group && (v = value_of(text, key)) != NULL) {
                value = strcpy(found, v);
                break;
            }
        }
        fclose(file);
    }
    if (size <= 0)
        return 0;
    copied = (int)strlen(value);
    if (copied > size - 1)
        copied = size - 1;
    memcpy(buffer, value, copied);
    buffer[copied] = '\0';
    return copied;
}

int WritePrivateProfileString(const char *group, const char *key, const char *value,
                              const char *file_name)
{
    char line[LINE_MAX_LEN], copy[LINE_MAX_LEN], *path = unix_path(file_name), *text = NULL;
    size_t length = 0;
    FILE *memory = open_memstream(&text, &length);
    FILE *file = fopen(path, "r");
    int in_group = 0, written = 0;

    if (file != NULL) {
        while (fgets(line, sizeof line, file) != NULL) {
            char *trimmed = trim(strcpy(copy, line));
            if (trimmed[0] == '[') {
                if (in_group && !written)
                    written = fprintf(memory, "%s=%s\n", key, value) > 0;
                in_group = is_group(trimmed, group);
            } else if (in_group && !written && value_of(trimmed, key) != NULL) {
                written = fprintf(memory, "%s=%s\n", key, value) > 0;
                continue;
            }
            fputs(line, memory);
            if (line[strlen(line) - 1] != '\n')
                fputc('\n', memory);
        }
        fclose(file);
    }
    if (!written) {
        if (!in_group)
            fprintf(memory, "[%s]\n", group);
        fprintf(memory, "%s=%s\n", key, value);
    }
    fclose(memory);

    file = fopen(path, "w");
    free(path);
    if (file == NULL) {
        free(text);
        return 0;
    }
    written = fwrite(text, 1, length, file) == length;
    free(text);
    return fclose(file) == 0 && written;
}
