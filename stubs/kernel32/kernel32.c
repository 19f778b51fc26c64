/*
 * Stand-in for kernel32.dll (Windows) as 001_DCSystem's CTargetNode uses it for the PDF check:
 * LoadLibraryA, GetProcAddress and FreeLibrary, over dlopen / dlsym / dlclose.
 * Mono maps "kernel32" to this library's libkernel32.so by the dllmap in the check program's App.config.
 * A Windows path ("C:\dir\DcPDFCk.dll") has its backslashes turned to '/', and a name ending in ".dll"
 * is loaded as "lib<name>.so" from the same folder (e.g. libDcPDFCk.so beside the program).
 */
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* HMODULE LoadLibraryA(LPCSTR lpFileName): NULL when the library can't be loaded. */
void *LoadLibraryA(const char *lpFileName)
{
    size_t n, i;
    char *path, *slash;
    void *h;

    if (lpFileName == NULL)
        return NULL;
    n = strlen(lpFileName);
    path = malloc(n + 8);
    if (path == NULL)
        return NULL;
    for (i = 0; i <= n; i++)
        path[i] = lpFileName[i] == '\\' ? '/' : lpFileName[i];
    if (n > 4 && strcasecmp(path + n - 4, ".dll") == 0) {
        /* dir/Name.dll -> dir/libName.so */
        slash = strrchr(path, '/');
        slash = slash ? slash + 1 : path;
        memmove(slash + 3, slash, strlen(slash) + 1);
        memcpy(slash, "lib", 3);
        strcpy(path + n + 3 - 4, ".so");
    }
    h = dlopen(path, RTLD_NOW | RTLD_LOCAL);
    free(path);
    return h;
}

/* FARPROC GetProcAddress(HMODULE hModule, LPCSTR lpProcName): NULL when not found. */
void *GetProcAddress(void *hModule, const char *lpProcName)
{
    if (hModule == NULL || lpProcName == NULL)
        return NULL;
    return dlsym(hModule, lpProcName);
}

/* BOOL FreeLibrary(HMODULE hModule): nonzero on success. */
int FreeLibrary(void *hModule)
{
    if (hModule == NULL)
        return 0;
    return dlclose(hModule) == 0;
}
