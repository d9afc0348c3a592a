/* Stand-in for the two kernel32 functions the add-in declares, built as libkernel32.so so that
   Mono finds it beside the add-in. GetPrivateProfileStringA reads a Windows INI file (the path may
   use backslashes); its ANSI (Latin-1) text is handed on as UTF-8, the encoding Mono expects for
   ANSI strings. LoadLibraryA loads the shared library it is given. */
#include <ctype.h>
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static void unix_path(const char *in, char *out, size_t size)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < size; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = 0;
    return s;
}

/* Copies text into buf (size bytes with the terminating 0), Latin-1 bytes as UTF-8. */
static int copy_out(const char *text, char *buf, int size)
{
    int n = 0;
    const unsigned char *p;
    for (p = (const unsigned char *)text; *p; p++) {
        if (*p < 0x80) {
            if (n + 1 >= size) break;
            buf[n++] = (char)*p;
        } else {
            if (n + 2 >= size) break;
            buf[n++] = (char)(0xC0 | (*p >> 6));
            buf[n++] = (char)(0x80 | (*p & 0x3F));
        }
    }
    if (size > 0)
        buf[n] = 0;
    return n;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    char path[4096], line[8192], *s, *eq;
    int in_section = 0;
    FILE *f;

    unix_path(file, path, sizeof path);
    f = fopen(path, "r");
    if (f) {
        while (fgets(line, sizeof line, f)) {
            s = trim(line);
            if (*s == '[') {
                char *close = strchr(s, ']');
                if (close) *close = 0;
                in_section = strcasecmp(s + 1, section) == 0;
            } else if (in_section && (eq = strchr(s, '=')) != NULL) {
                *eq = 0;
                if (strcasecmp(trim(s), key) == 0) {
                    fclose(f);
                    return copy_out(trim(eq + 1), buf, size);
                }
            }
        }
        fclose(f);
    }
    return copy_out(def ? def : "", buf, size);
}

intptr_t LoadLibraryA(const char *name)
{
    char path[4096];
    unix_path(name, path, sizeof path);
    return (intptr_t)dlopen(path, RTLD_NOW);
}
