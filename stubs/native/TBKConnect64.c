/* Stand-in for the eAssistant bridge TBKConnect64.dll (with its Java runtime and the sign-in
   service behind it), built as libTBKConnect64.so so that Mono finds it beside the add-in. It starts
   no module and asks no server: it keeps the callback, the login state (logged in when user and
   password are both non-empty), the current module and the calculation handed to it. Like the
   bridge it calls the callback with event 3 (AfterModuleStart) once a module has started. Each call
   is reported on stderr and appended as one line to TBKConnect64.log beside itself. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef void (*tbk_callback)(void *callee, int eventType, const char *moduleName, const uint16_t *calculationData);

static tbk_callback callback;
static void *caller;
static int loggedIn;
static char currentModule[256];
static char *calculation;

static void report(const char *what, const char *text)
{
    Dl_info info;
    char log[4096], *slash;
    FILE *f;

    fprintf(stderr, "TBKConnect64: %s %s\n", what, text);
    if (dladdr((void *)report, &info) && info.dli_fname) {
        snprintf(log, sizeof log - 32, "%s", info.dli_fname);
        slash = strrchr(log, '/');
        strcpy(slash ? slash + 1 : log, "TBKConnect64.log");
        f = fopen(log, "a");
        if (f) {
            fprintf(f, "%s %s\n", what, text);
            fclose(f);
        }
    }
}

/* A UTF-16 string as a new UTF-8 string (the caller frees it). */
static char *utf8(const uint16_t *s)
{
    size_t n = 0, i = 0;
    char *out;
    uint32_t c;

    while (s && s[n])
        n++;
    out = malloc(4 * n + 1);
    for (; s && *s; s++) {
        c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) {
            out[i++] = (char)c;
        } else if (c < 0x800) {
            out[i++] = (char)(0xC0 | (c >> 6));
            out[i++] = (char)(0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            out[i++] = (char)(0xE0 | (c >> 12));
            out[i++] = (char)(0x80 | ((c >> 6) & 0x3F));
            out[i++] = (char)(0x80 | (c & 0x3F));
        } else {
            out[i++] = (char)(0xF0 | (c >> 18));
            out[i++] = (char)(0x80 | ((c >> 12) & 0x3F));
            out[i++] = (char)(0x80 | ((c >> 6) & 0x3F));
            out[i++] = (char)(0x80 | (c & 0x3F));
        }
    }
    out[i] = 0;
    return out;
}

int EA_create(const char *tbkPath, const char *user, const char *pass, const char *loglevel,
              void *callee, tbk_callback pfTBKCallback)
{
    callback = pfTBKCallback;
    caller = callee;
    report("create", tbkPath ? tbkPath : "");
    return 0;
}

int TBK_ea_login(const uint16_t *user, const uint16_t *pass)
{
    char *name = utf8(user);
    loggedIn = user && user[0] && pass && pass[0];
    report(loggedIn ? "login" : "loginRefused", name);
    free(name);
    return loggedIn;
}

int TBK_ea_IsLoggedIn(void)
{
    return loggedIn;
}

void TBK_ea_logout(void)
{
    loggedIn = 0;
    report("logout", "");
}

/* The window handle of the stand-in's own (absent) main window. */
int64_t TBK_startFromPlugin(const char *lang, int hidden)
{
    report("startFromPlugin", lang ? lang : "");
    return 4711;
}

void TBK_startModule(const char *moduleName)
{
    snprintf(currentModule, sizeof currentModule, "%s", moduleName ? moduleName : "");
    report("startModule", currentModule);
    if (callback)
        callback(caller, 3, currentModule, NULL);
}

void TBK_setCalculationDataWchar(const uint16_t *calculationData)
{
    free(calculation);
    calculation = utf8(calculationData);
    report("calculationData", calculation);
}

/* The marshaller frees the string it is handed: a fresh copy each time. */
char *TBK_getCurrentModuleName(void)
{
    return strdup(currentModule);
}

void TBK_quitCurrentModule(void)
{
    report("quitModule", currentModule);
    currentModule[0] = 0;
}

void TBK_quit(void)
{
    report("quit", currentModule);
    currentModule[0] = 0;
}

int TBK_destroy(void)
{
    callback = NULL;
    report("destroy", "");
    return 0;
}
