/* kernel32.c - stand-in for the Windows kernel32.dll, built as libkernel32.so for Mono's
 * Declare ... Lib "kernel32". It is not the Windows library: only the members the program
 * reaches are here, answered from this Linux machine.
 *
 * GetPrivateProfileStringA reads a real ini file. Under Mono a ByVal String buffer is copied
 * back whole, so the rest of the caller's buffer (nSize) is filled with spaces, not ended with
 * a NUL: callers that only Trim then get the text itself. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <stddef.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <sys/utsname.h>

static char *trim(char *s)
{
    char *e = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (e > s && isspace((unsigned char)e[-1])) e--;
    *e = 0;
    return s;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int nSize, const char *file)
{
    char path[4096], line[4096], *s, *p, *val = NULL;
    int inSection = 0, n;
    FILE *f;

    /* Windows paths: backslashes become slashes. */
    snprintf(path, sizeof path, "%s", file);
    for (p = path; *p; p++) if (*p == '\\') *p = '/';
    if ((f = fopen(path, "r")) != NULL) {
        while (!val && fgets(line, sizeof line, f)) {
            s = trim(line);
            if (*s == '[') {
                if (inSection) break; /* only the first section of that name is read */
                if ((p = strchr(s, ']')) != NULL) *p = 0;
                inSection = strcasecmp(s + 1, section) == 0;
            } else if (inSection && (p = strchr(s, '=')) != NULL) {
                *p = 0;
                if (strcasecmp(trim(s), key) == 0) val = trim(p + 1);
            }
        }
        fclose(f);
    }
    if (val) {
        /* As Windows does, one pair of matching surrounding quotes is dropped. */
        n = strlen(val);
        if (n >= 2 && (val[0] == '"' || val[0] == '\'') && val[n - 1] == val[0]) {
            val[n - 1] = 0;
            val++;
        }
    } else {
        val = (char *)(def ? def : "");
    }
    if (nSize <= 0) return 0;
    n = strlen(val);
    if (n > nSize - 1) n = nSize - 1;
    memcpy(buf, val, n);
    memset(buf + n, ' ', nSize - n);
    return n;
}

/* The OSVERSIONINFOA / OSVERSIONINFOEXA layouts; dwOSVersionInfoSize tells which. */
typedef struct {
    int dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    char szCSDVersion[128];
    unsigned short wServicePackMajor, wServicePackMinor, wSuiteMask;
    unsigned char wProductType, wReserved;
} OSVERSIONINFOEX;

/* Version numbers are this machine's kernel release (major.minor.build); the platform is NT's
 * (2), no service pack, suite or product type. As on Windows, a size that is neither layout's
 * fails. */
int GetVersionExA(OSVERSIONINFOEX *v)
{
    struct utsname u;
    int size = v->dwOSVersionInfoSize;

    if ((size != (int)offsetof(OSVERSIONINFOEX, wServicePackMajor) && size != (int)sizeof *v) || uname(&u) != 0) return 0;
    memset((char *)v + sizeof(int), 0, size - sizeof(int));
    sscanf(u.release, "%d.%d.%d", &v->dwMajorVersion, &v->dwMinorVersion, &v->dwBuildNumber);
    v->dwPlatformId = 2;
    return 1;
}

/* The system directory is the folder of this machine's C library. Returns the length written,
 * or the size needed (with the NUL) when the buffer is too small, as Windows does. */
int GetSystemDirectoryA(char *buf, int nSize)
{
    Dl_info info;
    const char *p;
    int n;

    if (!dladdr((void *)fopen, &info) || (p = strrchr(info.dli_fname, '/')) == NULL) return 0;
    n = p - info.dli_fname;
    if (n + 1 > nSize) return n + 1;
    memcpy(buf, info.dli_fname, n);
    buf[n] = 0;
    return n;
}
