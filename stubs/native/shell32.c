/* Stand-in for the shell32 function the add-in declares (ShellExecuteA), built as libshell32.so:
   for "shell32.dll" Mono drops the ".dll" and finds lib<name>.so beside the add-in. It opens
   nothing; it reports what it would open ("open <file>") on stderr and as a line appended to
   shell32.log beside itself, and returns as ShellExecute does on success (a value above 32). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <string.h>

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show)
{
    Dl_info info;
    char log[4096], *slash;
    FILE *f;

    fprintf(stderr, "ShellExecute: %s %s %s\n", operation, file, parameters ? parameters : "");
    if (dladdr((void *)ShellExecuteA, &info) && info.dli_fname) {
        snprintf(log, sizeof log - 16, "%s", info.dli_fname);
        slash = strrchr(log, '/');
        strcpy(slash ? slash + 1 : log, "shell32.log");
        f = fopen(log, "a");
        if (f) {
            fprintf(f, "%s %s\n", operation, file);
            fclose(f);
        }
    }
    return 42;
}
