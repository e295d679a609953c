/* Stand-in for the parts of Windows' kernel32.dll that the add-in declares: the profile (INI file) functions that
   iniset.inifile calls, and CreateFileA and CloseHandle for IsFileRun. Built by the build into libkernel32.so.
   Paths may carry backslashes; they are taken as slashes. */
#include <ctype.h>
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

typedef struct { char **line; int count; } Lines;

static char *unix_path(const char *path) {
    char *copy = strdup(path);
    for (char *c = copy; *c; c++) if (*c == '\\') *c = '/';
    return copy;
}

/* The trimmed text between from and to, in a new string. */
static char *trimmed(const char *from, const char *to) {
    while (from < to && isspace((unsigned char)*from)) from++;
    while (to > from && isspace((unsigned char)to[-1])) to--;
    return strndup(from, to - from);
}

static Lines load(const char *file) {
    Lines lines = { NULL, 0 };
    char *path = unix_path(file);
    FILE *f = fopen(path, "rb");
    free(path);
    if (!f) return lines;
    char *text = NULL;
    size_t size = 0;
    ssize_t length;
    while ((length = getline(&text, &size, f)) >= 0) {
        lines.line = realloc(lines.line, (lines.count + 1) * sizeof(char *));
        lines.line[lines.count++] = trimmed(text, text + length);
    }
    free(text);
    fclose(f);
    return lines;
}

static void save(const char *file, Lines *lines) {
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f) return;
    for (int i = 0; i < lines->count; i++) fprintf(f, "%s\r\n", lines->line[i]);
    fclose(f);
}

static void release(Lines *lines) {
    for (int i = 0; i < lines->count; i++) free(lines->line[i]);
    free(lines->line);
}

static void insert(Lines *lines, int at, char *text) {
    lines->line = realloc(lines->line, (lines->count + 1) * sizeof(char *));
    memmove(lines->line + at + 1, lines->line + at, (lines->count - at) * sizeof(char *));
    lines->line[at] = text;
    lines->count++;
}

static void erase(Lines *lines, int from, int to) {
    for (int i = from; i < to; i++) free(lines->line[i]);
    memmove(lines->line + from, lines->line + to, (lines->count - to) * sizeof(char *));
    lines->count -= to - from;
}

/* The line of the section's header, or -1; *end is the line after the section's last entry. */
static int find_section(Lines *lines, const char *section, int *end) {
    int start = -1;
    for (int i = 0; i < lines->count; i++) {
        char *text = lines->line[i];
        if (text[0] != '[') continue;
        if (start >= 0) { *end = i; return start; }
        char *close = strchr(text, ']');
        char *name = trimmed(text + 1, close ? close : text + strlen(text));
        if (strcasecmp(name, section) == 0) start = i;
        free(name);
    }
    *end = lines->count;
    return start;
}

static int find_key(Lines *lines, int start, int end, const char *key) {
    for (int i = start + 1; i < end; i++) {
        char *equals = strchr(lines->line[i], '=');
        if (!equals) continue;
        char *name = trimmed(lines->line[i], equals);
        int same = strcasecmp(name, key) == 0;
        free(name);
        if (same) return i;
    }
    return -1;
}

/* Copies the key's value (or the default when it is absent) with a closing NUL; returns its length. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *fallback, char *buffer, int size, const char *file) {
    Lines lines = load(file);
    int end, start = find_section(&lines, section, &end);
    int at = start >= 0 ? find_key(&lines, start, end, key) : -1;
    char *value = at >= 0 ? trimmed(strchr(lines.line[at], '=') + 1, lines.line[at] + strlen(lines.line[at])) : strdup(fallback ? fallback : "");
    int length = (int)strlen(value);
    if (length > size - 1) length = size - 1;
    memcpy(buffer, value, length);
    buffer[length] = '\0';
    free(value);
    release(&lines);
    return length;
}

/* Sets the key, or deletes it when value is NULL; the file is made when first written. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    Lines lines = load(file);
    int end, start = find_section(&lines, section, &end);
    int at = start >= 0 ? find_key(&lines, start, end, key) : -1;
    if (value) {
        char *entry = malloc(strlen(key) + strlen(value) + 2);
        sprintf(entry, "%s=%s", key, value);
        if (at >= 0) { free(lines.line[at]); lines.line[at] = entry; }
        else {
            if (start < 0) {
                char *header = malloc(strlen(section) + 3);
                sprintf(header, "[%s]", section);
                insert(&lines, end = lines.count, header);
                end++;
            }
            while (end > start + 1 && lines.line[end - 1][0] == '\0') end--;
            insert(&lines, end, entry);
        }
    } else if (at >= 0) erase(&lines, at, at + 1);
    save(file, &lines);
    release(&lines);
    return 1;
}

/* Copies the section's entries, each closed by a NUL, the whole closed by a second NUL; returns the length without the last. */
int GetPrivateProfileSectionA(const char *section, char *buffer, int size, const char *file) {
    Lines lines = load(file);
    int end, start = find_section(&lines, section, &end);
    long length = 0;
    for (int i = start + 1; start >= 0 && i < end; i++) {
        long entry = (long)strlen(lines.line[i]);
        if (entry == 0 || lines.line[i][0] == ';') continue;
        if (length + entry + 2 > size) break;
        memcpy(buffer + length, lines.line[i], entry + 1);
        length += entry + 1;
    }
    buffer[length] = '\0';
    release(&lines);
    return length;
}

/* Replaces the section's entries with the NUL-separated list; a NULL list deletes the section. */
long WritePrivateProfileSectionA(const char *section, const char *entries, const char *file) {
    Lines lines = load(file);
    int end, start = find_section(&lines, section, &end);
    if (start >= 0) erase(&lines, start, end);
    else start = lines.count;
    if (entries) {
        char *header = malloc(strlen(section) + 3);
        sprintf(header, "[%s]", section);
        insert(&lines, start++, header);
        for (const char *entry = entries; *entry; entry += strlen(entry) + 1) insert(&lines, start++, strdup(entry));
    }
    save(file, &lines);
    release(&lines);
    return 1;
}

#define GENERIC_WRITE 0x40000000

/* Opens an existing file (the add-in asks for OPEN_EXISTING only); fails (-1) when it is missing, or is a running program opened for writing (ETXTBSY). */
int CreateFileA(const char *file, int access, int share, const char *security, int disposition, int flags, int template_file) {
    char *path = unix_path(file);
    int mode = (access & GENERIC_WRITE) ? O_RDWR : O_RDONLY;
    int handle = open(path, mode | O_CLOEXEC);
    free(path);
    return handle;
}

int CloseHandle(int handle) {
    return handle >= 0 && close(handle) == 0;
}
