/* Replacement for the Windows kernel32 INI file functions that the plug-in declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA), built into libkernel32.so.
 * Sections and keys match without regard to case; backslashes in the path are separators. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path);
    for (char *c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *trim(char *s)
{
    while (isspace((unsigned char)*s))
        s++;
    char *end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Reads the whole file; NULL when it cannot be read. */
static char *read_file(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    long size = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *text = malloc(size + 1);
    text[fread(text, 1, size, f)] = '\0';
    fclose(f);
    return text;
}

/* Is this line "[section]"? */
static int is_section(char *line, const char *section)
{
    char *l = trim(line);
    size_t n = strlen(l);
    if (n < 2 || l[0] != '[' || l[n - 1] != ']')
        return 0;
    l[n - 1] = '\0';
    return section == NULL || strcasecmp(trim(l + 1), section) == 0;
}

/* Is this line "key=value"? Then *value points at the trimmed value. */
static int is_key(char *line, const char *key, char **value)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return 0;
    *eq = '\0';
    *value = trim(eq + 1);
    return strcasecmp(trim(line), key) == 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char *path = unix_path(file);
    char *text = read_file(path);
    const char *found = def ? def : "";
    int in_section = 0;
    char *value;
    for (char *line = text ? strtok(text, "\r\n") : NULL; line; line = strtok(NULL, "\r\n")) {
        char copy[4096];
        snprintf(copy, sizeof copy, "%s", line);
        if (is_section(copy, NULL)) {
            snprintf(copy, sizeof copy, "%s", line);
            in_section = is_section(copy, section);
        } else if (in_section && is_key(line, key, &value)) {
            found = value;
            break;
        }
    }
    int n = 0;
    if (size > 0) {
        n = (int)strlen(found);
        if (n > size - 1)
            n = size - 1;
        memcpy(buffer, found, n);
        buffer[n] = '\0';
    }
    free(text);
    free(path);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file);
    char *text = read_file(path);
    FILE *out = fopen(path, "wb");
    free(path);
    if (!out) {
        free(text);
        return 0;
    }
    int in_section = 0, section_seen = 0, written = 0;
    char *v;
    for (char *line = text ? strtok(text, "\r\n") : NULL; line; line = strtok(NULL, "\r\n")) {
        char copy[4096];
        snprintf(copy, sizeof copy, "%s", line);
        if (is_section(copy, NULL)) {
            if (in_section && !written) {
                fprintf(out, "%s=%s\r\n", key, value);
                written = 1;
            }
            snprintf(copy, sizeof copy, "%s", line);
            in_section = is_section(copy, section);
            section_seen |= in_section;
        } else {
            snprintf(copy, sizeof copy, "%s", line);
            if (in_section && is_key(copy, key, &v)) {
                if (!written)
                    fprintf(out, "%s=%s\r\n", key, value);
                written = 1;
                continue;
            }
        }
        fprintf(out, "%s\r\n", line);
    }
    if (!written) {
        if (!section_seen)
            fprintf(out, "[%s]\r\n", section);
        fprintf(out, "%s=%s\r\n", key, value);
    }
    fclose(out);
    free(text);
    return 1;
}
