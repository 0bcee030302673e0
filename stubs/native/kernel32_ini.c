/*
 * Stands in for kernel32's WritePrivateProfileString as Print.cs (SandPosPayAsync) calls it to
 * write "com" under [COMDEF] of sand.ini. It really writes the ini file: the key's line is
 * replaced or added to its section, the section is added when absent, the file created when
 * missing. Backslashes of the Windows path are read as '/'. A NULL key removes the section, a NULL
 * value removes the key, as the Win32 call does. Returns nonzero on success, 0 on failure.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static int ini_is_section(const char *line, const char *section)
{
    size_t n = strlen(section);

    while (*line == ' ' || *line == '\t')
        line++;
    return line[0] == '[' && strncasecmp(line + 1, section, n) == 0 && line[1 + n] == ']';
}

static int ini_is_key(const char *line, const char *key)
{
    size_t n = strlen(key);

    while (*line == ' ' || *line == '\t')
        line++;
    if (strncasecmp(line, key, n) != 0)
        return 0;
    line += n;
    while (*line == ' ' || *line == '\t')
        line++;
    return *line == '=';
}

long WritePrivateProfileString(const char *section, const char *key, const char *val, const char *filePath)
{
    char path[1024], *text = NULL, *line, *next;
    size_t size = 0;
    FILE *file;
    int in_section = 0, found_section = 0, written = 0;
    char *p;

    if (section == NULL || filePath == NULL || strlen(filePath) >= sizeof(path))
        return 0;
    strcpy(path, filePath);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    file = fopen(path, "r");
    if (file != NULL) {
        fseek(file, 0, SEEK_END);
        size = (size_t)ftell(file);
        fseek(file, 0, SEEK_SET);
        text = calloc(size + 1, 1);
        if (text == NULL || fread(text, 1, size, file) != size) {
            fclose(file);
            free(text);
            return 0;
        }
        fclose(file);
    }
    file = fopen(path, "w");
    if (file == NULL) {
        free(text);
        return 0;
    }
    for (line = text; line != NULL && *line; line = next) {
        next = strchr(line, '\n');
        if (next != NULL)
            *next++ = '\0';
        if (line[0] != '\0' && line[strlen(line) - 1] == '\r')
            line[strlen(line) - 1] = '\0';
        if (line[strspn(line, " \t")] == '[') {
            if (in_section && !written && key != NULL && val != NULL) {
                fprintf(file, "%s=%s\n", key, val);
                written = 1;
            }
            in_section = ini_is_section(line, section);
            found_section |= in_section;
            if (in_section && key == NULL)
                continue;
        } else if (in_section && (key == NULL || ini_is_key(line, key))) {
            if (key != NULL && val != NULL && !written) {
                fprintf(file, "%s=%s\n", key, val);
                written = 1;
            }
            continue;
        }
        fprintf(file, "%s\n", line);
    }
    if (key != NULL && val != NULL && !written) {
        if (!found_section)
            fprintf(file, "[%s]\n", section);
        fprintf(file, "%s=%s\n", key, val);
    }
    fclose(file);
    free(text);
    return 1;
}
