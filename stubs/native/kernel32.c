/*
 * Stand-in for the Windows kernel32.dll functions the program declares (Mono looks for
 * libkernel32.so beside the program): Sleep (001/002 modDPGlobals, clsDPSemaphore, modDPEngine),
 * LoadLibraryEx, GetProcAddress, FreeLibrary, SetErrorMode (clsNDCSWNetwork), AttachConsole and
 * FreeConsole (003 frmMain).
 *
 * LoadLibraryEx takes the Windows path the program builds ("C:\...\CSW DLLs\64-Bit\MLP_1.dll" or
 * "/app/bin\CSW DLLs\64-Bit\MLP_1.dll"): backslashes become slashes, a drive letter is dropped,
 * and names are matched without regard to case as Windows does, then the file is loaded with
 * dlopen. Failures leave a Windows error code in errno, which Mono hands to Err.LastDllError.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <dirent.h>
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>
#include <fcntl.h>
#include <sched.h>
#include <signal.h>
#include <stdio.h>

#define EXPORT __attribute__((visibility("default")))

#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87
#define ERROR_MOD_NOT_FOUND 126
#define ERROR_PROC_NOT_FOUND 127
#define ERROR_BAD_EXE_FORMAT 193
#define LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR 0x100

EXPORT void Sleep(uint32_t dwMilliseconds)
{
    struct timespec ts;
    if (dwMilliseconds == 0) { sched_yield(); return; }
    if (dwMilliseconds == 0xFFFFFFFFu) { for (;;) pause(); }           /* INFINITE */
    ts.tv_sec = dwMilliseconds / 1000;
    ts.tv_nsec = (long)(dwMilliseconds % 1000) * 1000000L;
    while (nanosleep(&ts, &ts) == -1 && errno == EINTR)                /* the runtime's signals */
        ;
}

/* Windows path -> existing Unix path, components matched case-insensitively when needed. */
static int unix_path(const char *win, char *out, size_t size)
{
    char tmp[4096], *p, *save = NULL, *part;
    size_t len;
    struct stat st;
    if (strlen(win) >= sizeof tmp) return 0;
    strcpy(tmp, win);
    for (p = tmp; *p; p++) if (*p == '\\') *p = '/';
    p = tmp;
    if (((p[0] >= 'A' && p[0] <= 'Z') || (p[0] >= 'a' && p[0] <= 'z')) && p[1] == ':') p += 2;
    if (stat(p, &st) == 0) { if (strlen(p) >= size) return 0; strcpy(out, p); return 1; }
    out[0] = 0;
    len = 0;
    if (*p == '/') { out[0] = '/'; out[1] = 0; len = 1; }
    for (part = strtok_r(p, "/", &save); part; part = strtok_r(NULL, "/", &save)) {
        char cand[4096];
        DIR *d;
        struct dirent *e;
        int found = 0;
        if (strcmp(part, ".") == 0) continue;
        if (len + strlen(part) + 2 > size) return 0;
        snprintf(cand, sizeof cand, "%s%s", out, part);
        if (stat(cand, &st) != 0 && (d = opendir(len ? out : "."))) {
            while ((e = readdir(d)))
                if (strcasecmp(e->d_name, part) == 0) { snprintf(cand, sizeof cand, "%s%s", out, e->d_name); found = 1; break; }
            closedir(d);
            if (!found) return 0;
        }
        strcpy(out, cand);
        len = strlen(out);
        out[len++] = '/'; out[len] = 0;
    }
    if (len > 1) out[len - 1] = 0;
    return stat(out, &st) == 0;
}

EXPORT void *LoadLibraryEx(const char *lpLibFileName, void *hFile, uint32_t dwFlags)
{
    char path[4096];
    const char *name = lpLibFileName;
    void *h;
    (void)hFile;
    if (name == NULL || *name == 0) { errno = ERROR_INVALID_PARAMETER; return NULL; }
    if ((dwFlags & LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR) &&
        !(name[0] == '/' || name[0] == '\\' || (name[0] && name[1] == ':'))) {
        errno = ERROR_INVALID_PARAMETER;                /* this flag wants a fully qualified path */
        return NULL;
    }
    if (!unix_path(name, path, sizeof path)) { errno = ERROR_MOD_NOT_FOUND; return NULL; }
    h = dlopen(path, RTLD_NOW | RTLD_LOCAL);
    if (h == NULL) { errno = ERROR_BAD_EXE_FORMAT; return NULL; }
    errno = 0;
    return h;
}

EXPORT void *GetProcAddress(void *hModule, const char *lpProcName)
{
    void *f;
    if (hModule == NULL || lpProcName == NULL) { errno = ERROR_INVALID_HANDLE; return NULL; }
    f = dlsym(hModule, lpProcName);
    errno = f ? 0 : ERROR_PROC_NOT_FOUND;
    return f;
}

EXPORT intptr_t FreeLibrary(void *hModule)
{
    if (hModule == NULL || dlclose(hModule) != 0) { errno = ERROR_INVALID_HANDLE; return 0; }
    return 1;
}

static uint32_t error_mode;

EXPORT intptr_t SetErrorMode(uint32_t uMode)
{
    uint32_t old = error_mode;
    error_mode = uMode;
    return old;
}

/* The process already writes to the terminal (or pipe) it was started from; attaching to the
 * parent's console (-1) succeeds when standard output is open. */
EXPORT int AttachConsole(int32_t dwProcessId)
{
    if (dwProcessId != -1 && kill(dwProcessId, 0) != 0) { errno = ERROR_INVALID_PARAMETER; return 0; }
    if (fcntl(STDOUT_FILENO, F_GETFD) == -1) { errno = ERROR_INVALID_HANDLE; return 0; }
    return 1;
}

EXPORT int FreeConsole(void) { return 1; }
