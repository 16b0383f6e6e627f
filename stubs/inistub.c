/* Stand-in for kernel32's GetPrivateProfileString and WritePrivateProfileString, which Mono
 * cannot reach on a non-Windows machine. Built as libinistub.so beside BBloggerUpgrade.exe and
 * reached through the dllmap in app.config. Section and key names match regardless of case,
 * the path may use backslashes, and strings arrive as UTF-8. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *name) {
    char *path = strdup(name), *p;
    for (p = path; *p; p++) if (*p == '\\') *p = '/';
    return path;
}

static char *trim(char *s) {
    char *end = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

/* The section name of a "[name]" line, or NULL for any other line. */
static char *section_of(char *line) {
    char *s = trim(line), *close = strchr(s, ']');
    if (*s != '[' || !close) return NULL;
    *close = 0;
    return trim(s + 1);
}

/* The value of a "key=value" line when its key is the one asked for, else NULL. */
static char *value_of(char *line, const char *key) {
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = 0;
    return strcasecmp(trim(line), key) == 0 ? trim(eq + 1) : NULL;
}

int GetPrivateProfileString(const char *app, const char *key, const char *def,
                            char *ret, int size, const char *file) {
    char line[4096], *path = unix_path(file), *name, *value;
    const char *result = def ? def : "";
    int in_section = 0, n = 0, i;
    FILE *f = fopen(path, "r");
    free(path);
    if (f) {
        while (fgets(line, sizeof line, f)) {
            if ((name = section_of(line))) in_section = strcasecmp(name, app) == 0;
            else if (in_section && (value = value_of(line, key))) { result = value; break; }
        }
    }
    if (size > 0) {
        snprintf(ret, (size_t)size, "%s", result);
        for (i = 0; ret[i]; i++) if ((ret[i] & 0xC0) != 0x80) n++;   /* characters, not bytes */
    }
    if (f) fclose(f);
    return n;
}

int WritePrivateProfileString(const char *app, const char *key, const char *value, const char *file) {
    char *path = unix_path(file), *text = NULL, *out, *line, *next, *name, copy[4096];
    size_t len = 0, cap;
    int in_section = 0, seen = 0, done = 0, written = 0;
    FILE *f = fopen(path, "r");
    if (f) {
        fseek(f, 0, SEEK_END);
        len = (size_t)ftell(f);
        rewind(f);
        text = malloc(len + 1);
        len = fread(text, 1, len, f);
        fclose(f);
    }
    if (!text) text = calloc(1, 1);
    text[len] = 0;
    cap = len + strlen(app) + strlen(key) + strlen(value) + 16;
    out = calloc(1, cap);
    for (line = text; *line; line = next) {
        next = strchr(line, '\n');
        next = next ? next + 1 : line + strlen(line);
        snprintf(copy, sizeof copy, "%.*s", (int)(next - line), line);
        if ((name = section_of(copy))) {
            if (in_section) {           /* the section ends without the key: add it here */
                sprintf(out + strlen(out), "%s=%s\n", key, value);
                done = 1;
                break;
            }
            in_section = seen = strcasecmp(name, app) == 0;
        } else if (in_section && value_of(copy, key)) {
            sprintf(out + strlen(out), "%s=%s\n", key, value);
            line = next;
            done = 1;
            break;
        }
        strncat(out, line, (size_t)(next - line));
    }
    if (done) strcat(out, line);
    else {
        if (len && text[len - 1] != '\n') strcat(out, "\n");
        if (!seen) sprintf(out + strlen(out), "[%s]\n", app);
        sprintf(out + strlen(out), "%s=%s\n", key, value);
    }
    f = fopen(path, "w");
    free(path);
    if (f) {
        written = fputs(out, f) >= 0;
        written = fclose(f) == 0 && written;
    }
    free(text);
    free(out);
    return written;
}
