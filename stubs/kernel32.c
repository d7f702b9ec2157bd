/* Stand-in for the two KERNEL32.DLL profile functions that clsIniFile declares,
 * GetPrivateProfileStringA and WritePrivateProfileStringA, which are not to be had off Windows.
 * The build compiles it into libkernel32.so; the dllmap in App.config sends the Declare lines here.
 * The file name arrives as clsIniFile builds it, so its backslashes are read as path separators. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; int count; } ini_lines;

static char *path_of(const char *file)
{
    char *path = strdup(file), *p;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    return path;
}

/* Reads the file into lines without their line ends; a missing file gives no lines. */
static ini_lines read_lines(const char *file)
{
    ini_lines ini = { NULL, 0 };
    char *path = path_of(file), *text = NULL, *start, *end;
    FILE *fp = fopen(path, "rb");
    long size;
    free(path);
    if (fp == NULL) return ini;
    fseek(fp, 0, SEEK_END);
    size = ftell(fp);
    fseek(fp, 0, SEEK_SET);
    text = calloc(size + 1, 1);
    size = (long)fread(text, 1, size, fp);
    fclose(fp);
    for (start = text; start < text + size; start = end + 1) {
        end = strchr(start, '\n');
        if (end == NULL) end = text + size;
        *end = '\0';
        if (end > start && end[-1] == '\r') end[-1] = '\0';
        ini.line = realloc(ini.line, (ini.count + 1) * sizeof(char *));
        ini.line[ini.count++] = strdup(start);
    }
    free(text);
    return ini;
}

static void free_lines(ini_lines *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

static const char *skip_spaces(const char *s)
{
    while (isspace((unsigned char)*s)) s++;
    return s;
}

/* Length of s without its trailing spaces. */
static size_t trimmed_length(const char *s, size_t n)
{
    while (n > 0 && isspace((unsigned char)s[n - 1])) n--;
    return n;
}

static int is_header(const char *line)
{
    return *skip_spaces(line) == '[';
}

/* The name of a "[name]" line matches section without regard to case. */
static int is_section(const char *line, const char *section)
{
    const char *name = skip_spaces(skip_spaces(line) + 1), *close;
    if (!is_header(line) || (close = strchr(name, ']')) == NULL) return 0;
    return trimmed_length(name, close - name) == strlen(section)
        && strncasecmp(name, section, strlen(section)) == 0;
}

/* Returns the text after '=' when the line holds key, matched without regard to case. */
static const char *key_value(const char *line, const char *key)
{
    const char *name = skip_spaces(line), *equal = strchr(name, '=');
    if (equal == NULL || trimmed_length(name, equal - name) != strlen(key)
        || strncasecmp(name, key, strlen(key)) != 0) return NULL;
    return equal + 1;
}

/* Finds the section's header line and the line after its last line; the header is -1 when absent. */
static int find_section(const ini_lines *ini, const char *section, int *end)
{
    int i, header = -1;
    for (i = 0; i < ini->count && header < 0; i++)
        if (is_section(ini->line[i], section)) header = i;
    for (*end = i; *end < ini->count && !is_header(ini->line[*end]); (*end)++) {}
    return header;
}

static int find_key(const ini_lines *ini, int header, int end, const char *key)
{
    int i;
    for (i = header + 1; header >= 0 && i < end; i++)
        if (key_value(ini->line[i], key) != NULL) return i;
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    ini_lines ini = read_lines(file);
    int end, header = find_section(&ini, section, &end), line = find_key(&ini, header, end, key);
    const char *value = def != NULL ? def : "";
    size_t length = strlen(value);
    if (line >= 0) {
        value = skip_spaces(key_value(ini.line[line], key));
        length = trimmed_length(value, strlen(value));
        if (length >= 2 && value[0] == '"' && value[length - 1] == '"') {
            value++;
            length -= 2;
        }
    }
    if (size <= 0) length = 0;
    else {
        if (length > (size_t)size - 1) length = size - 1;
        memcpy(buffer, value, length);
        buffer[length] = '\0';
    }
    free_lines(&ini);
    return (int)length;
}

/* Sets key in section to value, adding the file, the section or the key when absent; a NULL
 * value removes the key. Returns nonzero on success and 0 when the file can't be written. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    ini_lines ini = read_lines(file);
    int end, header = find_section(&ini, section, &end), line = find_key(&ini, header, end, key);
    int at = line >= 0 ? line : end, i;   /* the line that the new entry goes before */
    char *path = path_of(file);
    FILE *fp = fopen(path, "wb");
    int written = fp != NULL;
    free(path);
    if (header >= 0 && line < 0)   /* a new key follows the section's last non-blank line */
        while (at - 1 > header && *skip_spaces(ini.line[at - 1]) == '\0') at--;
    for (i = 0; written && i <= ini.count; i++) {
        if (i == at && value != NULL) {
            if (header < 0) fprintf(fp, "[%s]\r\n", section);
            fprintf(fp, "%s=%s\r\n", key, value);
        }
        if (i < ini.count && i != line) fprintf(fp, "%s\r\n", ini.line[i]);
    }
    if (written) fclose(fp);
    free_lines(&ini);
    return written;
}
