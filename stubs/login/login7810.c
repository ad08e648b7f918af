/*
 * Stand-in for 7810PCLogin.dll, the native sign-in library of the 7810PC portal, which cannot be
 * had on this machine. _NewLogin checks a name and password against 7810PCLogin.users, the users
 * file that lies beside this library (one user a line: name password user-id level).
 * The same library stands in for kernel32's LoadLibrary, GetProcAddress and FreeLibrary (dllmap in
 * LorvaLin.dll.config), which Mono does not map on Linux.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* UTF-16 from the caller (LPWStr) to UTF-8; names and passwords here are ASCII or BMP text. */
static void utf16_to_utf8(const uint16_t *in, char *out, size_t size)
{
    size_t n = 0;
    for (; in && *in && n + 4 < size; in++) {
        uint16_t c = *in;
        if (c < 0x80) {
            out[n++] = (char)c;
        } else if (c < 0x800) {
            out[n++] = (char)(0xC0 | (c >> 6));
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else {
            out[n++] = (char)(0xE0 | (c >> 12));
            out[n++] = (char)(0x80 | ((c >> 6) & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        }
    }
    out[n] = '\0';
}

/* Returns 0 when the user is known and the password matches, 1 for an unknown name, 2 for a
 * wrong password and 3 when the users file cannot be read. */
int _NewLogin(const uint16_t *name, const uint16_t *password, double *userID, int *userLevel)
{
    char wantName[256], wantPassword[256], path[4096], line[1024];
    char fileName[256], filePassword[256];
    double id;
    int level, rc = 1;
    Dl_info info;
    FILE *f;

    utf16_to_utf8(name, wantName, sizeof wantName);
    utf16_to_utf8(password, wantPassword, sizeof wantPassword);
    if (!dladdr((void *)_NewLogin, &info) || !info.dli_fname)
        return 3;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    char *slash = strrchr(path, '/');
    snprintf(slash ? slash + 1 : path, sizeof path - (slash ? (size_t)(slash + 1 - path) : 0),
             "7810PCLogin.users");
    f = fopen(path, "r");
    if (!f)
        return 3;
    while (fgets(line, sizeof line, f)) {
        if (line[0] == '#')
            continue;
        if (sscanf(line, "%255s %255s %lf %d", fileName, filePassword, &id, &level) != 4)
            continue;
        if (strcasecmp(fileName, wantName) != 0)
            continue;
        if (strcmp(filePassword, wantPassword) == 0) {
            *userID = id;
            *userLevel = level;
            rc = 0;
        } else {
            rc = 2;
        }
        break;
    }
    fclose(f);
    return rc;
}

/* kernel32 stand-ins: a Windows path's backslashes are read as slashes. */
void *LoadLibrary(const char *path)
{
    char unixPath[4096];
    size_t i;
    for (i = 0; path && path[i] && i + 1 < sizeof unixPath; i++)
        unixPath[i] = path[i] == '\\' ? '/' : path[i];
    unixPath[i] = '\0';
    return dlopen(unixPath, RTLD_NOW | RTLD_LOCAL);
}

void *GetProcAddress(void *module, const char *name)
{
    return module ? dlsym(module, name) : NULL;
}

int FreeLibrary(void *module)
{
    return module && dlclose(module) == 0;
}
