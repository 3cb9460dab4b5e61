/* advapi32.c - stand-in for the registry calls of the Windows advapi32.dll, built as
 * libadvapi32.so for Mono's Declare ... Lib "advapi32.dll". It is not the Windows registry:
 * keys and values under HKEY_CLASSES_ROOT, HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE live in a
 * plain text file, read at the first call and written again after every change, so that a
 * run's registrations can be read after it.
 *
 * File: $REGISTRY_FILE if set, else registry.txt beside this library (the exe's folder).
 * One line per key:    HKEY_CLASSES_ROOT\.pbn\DefaultIcon
 * one line per value:  HKEY_CLASSES_ROOT\.pbn\DefaultIcon|name|type|data
 * where an empty name is the key's default value, type is the REG_ number (1 = REG_SZ) and data
 * is the text for REG_SZ / REG_EXPAND_SZ, hex digits (two per byte) for other types. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259

static char **line;
static int nLine, loaded;
static char *handle[256]; /* key path per open handle; the handle is the index + 1 */

static const char *fileName(void)
{
    static char name[4096];
    Dl_info info;

    if (getenv("REGISTRY_FILE")) return getenv("REGISTRY_FILE");
    dladdr((void *)fileName, &info);
    snprintf(name, sizeof name, "%s", info.dli_fname);
    strcpy(strrchr(name, '/') ? strrchr(name, '/') + 1 : name, "registry.txt");
    return name;
}

static void addLine(const char *s)
{
    line = realloc(line, (nLine + 1) * sizeof *line);
    line[nLine++] = strdup(s);
}

static void dropLine(int i)
{
    free(line[i]);
    memmove(line + i, line + i + 1, (--nLine - i) * sizeof *line);
}

static void load(void)
{
    char s[8192];
    FILE *f;

    if (loaded++) return;
    if ((f = fopen(fileName(), "r")) == NULL) return;
    while (fgets(s, sizeof s, f)) {
        s[strcspn(s, "\r\n")] = 0;
        if (*s) addLine(s);
    }
    fclose(f);
}

static void save(void)
{
    FILE *f = fopen(fileName(), "w");
    int i;

    if (f == NULL) return;
    for (i = 0; i < nLine; i++) fprintf(f, "%s\n", line[i]);
    fclose(f);
}

/* 1 when line i is key `path` itself or one of its values, 2 when it lies below `path`. */
static int under(int i, const char *path)
{
    size_t n = strlen(path);

    if (strncasecmp(line[i], path, n) != 0) return 0;
    if (line[i][n] == 0 || line[i][n] == '|') return 1;
    return line[i][n] == '\\' ? 2 : 0;
}

static int exists(const char *path)
{
    int i;

    if (strchr(path, '\\') == NULL) return 1; /* a root */
    for (i = 0; i < nLine; i++) if (under(i, path)) return 1;
    return 0;
}

/* The full path of subkey `sub` below open key hKey, trailing backslashes dropped. */
static int keyPath(int hKey, const char *sub, char *path)
{
    static const char *root[] = {"HKEY_CLASSES_ROOT", "HKEY_CURRENT_USER", "HKEY_LOCAL_MACHINE"};
    const char *base;
    size_t n;

    load();
    if (hKey >= (int)0x80000000 && hKey <= (int)0x80000002) base = root[hKey - (int)0x80000000];
    else if (hKey >= 1 && hKey <= 256 && handle[hKey - 1]) base = handle[hKey - 1];
    else return ERROR_INVALID_HANDLE;
    snprintf(path, 4096, sub && *sub ? "%s\\%s" : "%s", base, sub);
    for (n = strlen(path); n > 0 && path[n - 1] == '\\'; n--) path[n - 1] = 0;
    return 0;
}

static int openHandle(const char *path, int *phkResult)
{
    int i;

    for (i = 0; i < 256 && handle[i]; i++);
    if (i == 256) return ERROR_ACCESS_DENIED;
    handle[i] = strdup(path);
    *phkResult = i + 1;
    return 0;
}

/* The line index of value `name` of key `path`, or -1. */
static int findValue(const char *path, const char *name)
{
    size_t n = strlen(path), m = strlen(name ? name : "");
    int i;

    for (i = 0; i < nLine; i++)
        if (under(i, path) == 1 && line[i][n] == '|' && strncasecmp(line[i] + n + 1, name ? name : "", m) == 0
            && line[i][n + 1 + m] == '|')
            return i;
    return -1;
}

int RegOpenKeyExA(int hKey, const char *lpSubKey, int ulOptions, int samDesired, int *phkResult)
{
    char path[4096];
    int r = keyPath(hKey, lpSubKey, path);

    if (r) return r;
    if (!exists(path)) return ERROR_FILE_NOT_FOUND;
    return openHandle(path, phkResult);
}

int RegOpenKeyA(int hKey, const char *lpSubKey, int *phkResult)
{
    return RegOpenKeyExA(hKey, lpSubKey, 0, 0, phkResult);
}

/* Creates the key and every missing key above it. */
int RegCreateKeyA(int hKey, const char *lpSubKey, int *phkResult)
{
    char path[4096], *p;
    int r = keyPath(hKey, lpSubKey, path), changed = 0;

    if (r) return r;
    for (p = strchr(path, '\\'); p; p = strchr(p + 1, '\\')) {
        *p = 0;
        if (!exists(path)) addLine(path), changed = 1;
        *p = '\\';
    }
    if (!exists(path)) addLine(path), changed = 1;
    if (changed) save();
    return openHandle(path, phkResult);
}

/* Deletes a key with its values; a key that still has subkeys is refused, as on Windows. */
int RegDeleteKeyA(int hKey, const char *lpSubKey)
{
    char path[4096];
    int r = keyPath(hKey, lpSubKey, path), i;

    if (r) return r;
    if (!exists(path)) return ERROR_FILE_NOT_FOUND;
    for (i = 0; i < nLine; i++) if (under(i, path) == 2) return ERROR_ACCESS_DENIED;
    for (i = nLine - 1; i >= 0; i--) if (under(i, path) == 1) dropLine(i);
    save();
    return 0;
}

/* The dwIndex-th distinct subkey name, in the order the file holds them. */
int RegEnumKeyExA(int hKey, int dwIndex, char *lpName, int *lpcbName, int lpReserved,
                  char *lpClass, int *lpcbClass, long long *lpftLastWriteTime)
{
    char path[4096];
    int r = keyPath(hKey, NULL, path), i, j, k = -1;
    size_t n = strlen(path) + 1, len = 0, lenJ;

    if (r) return r;
    for (i = 0; i < nLine && k < dwIndex; i++) {
        if (under(i, path) != 2) continue;
        len = strcspn(line[i] + n, "\\|");
        for (j = 0; j < i; j++) {
            lenJ = under(j, path) == 2 ? strcspn(line[j] + n, "\\|") : 0;
            if (lenJ == len && strncasecmp(line[j] + n, line[i] + n, len) == 0) break;
        }
        if (j == i && ++k == dwIndex) break;
    }
    if (k < dwIndex) return ERROR_NO_MORE_ITEMS;
    if ((int)len + 1 > *lpcbName) return ERROR_MORE_DATA;
    memcpy(lpName, line[i] + n, len);
    lpName[len] = 0;
    *lpcbName = len;
    return 0;
}

/* Type and data of a value from its line's "type|data" part at p. */
static int readValue(const char *p, int *lpType, unsigned char *lpData, int *lpcbData)
{
    int r = 0, i, type = atoi(p), size;
    unsigned int byte;

    p = strchr(p, '|') + 1;
    size = type == 1 || type == 2 ? (int)strlen(p) + 1 : (int)strlen(p) / 2;
    if (lpType) *lpType = type;
    if (lpData && *lpcbData < size) r = ERROR_MORE_DATA;
    else if (lpData && (type == 1 || type == 2)) memcpy(lpData, p, size);
    else if (lpData) for (i = 0; i < size && sscanf(p + 2 * i, "%2x", &byte) == 1; i++) lpData[i] = byte;
    if (lpcbData) *lpcbData = size;
    return r;
}

int RegQueryValueExA(int hKey, const char *lpValueName, int lpReserved, int *lpType,
                     unsigned char *lpData, int *lpcbData)
{
    char path[4096], *p;
    int r = keyPath(hKey, NULL, path), i;

    if (r) return r;
    if ((i = findValue(path, lpValueName)) < 0) return ERROR_FILE_NOT_FOUND;
    p = line[i] + strlen(path) + 1;
    return readValue(strchr(p, '|') + 1, lpType, lpData, lpcbData);
}

/* The dwIndex-th value of the key, in the order the file holds them: its name (the size in and
 * the length out without the NUL, as on Windows), type and data. */
int RegEnumValueA(int hKey, int dwIndex, char *lpValueName, int *lpcchValueName, int lpReserved,
                  int *lpType, unsigned char *lpData, int *lpcbData)
{
    char path[4096], *p;
    int r = keyPath(hKey, NULL, path), i, k = -1;
    size_t n = strlen(path), len;

    if (r) return r;
    for (i = 0; i < nLine; i++)
        if (under(i, path) == 1 && line[i][n] == '|' && ++k == dwIndex) break;
    if (i == nLine) return ERROR_NO_MORE_ITEMS;
    p = line[i] + n + 1;
    len = strcspn(p, "|");
    if ((int)len + 1 > *lpcchValueName) return ERROR_MORE_DATA;
    memcpy(lpValueName, p, len);
    lpValueName[len] = 0;
    *lpcchValueName = len;
    return readValue(p + len + 1, lpType, lpData, lpcbData);
}

int RegSetValueExA(int hKey, const char *lpValueName, int Reserved, int dwType,
                   const unsigned char *lpData, int cbData)
{
    char path[4096], *s, *p;
    int r = keyPath(hKey, NULL, path), i;

    if (r) return r;
    if ((i = findValue(path, lpValueName)) >= 0) dropLine(i);
    s = malloc(strlen(path) + strlen(lpValueName ? lpValueName : "") + 2 * cbData + 32);
    p = s + sprintf(s, "%s|%s|%d|", path, lpValueName ? lpValueName : "", dwType);
    if (dwType == 1 || dwType == 2) p += sprintf(p, "%.*s", cbData, (const char *)lpData);
    else for (i = 0; i < cbData; i++) p += sprintf(p, "%02x", lpData[i]);
    addLine(s);
    free(s);
    save();
    return 0;
}

int RegDeleteValueA(int hKey, const char *lpValueName)
{
    char path[4096];
    int r = keyPath(hKey, NULL, path), i;

    if (r) return r;
    if ((i = findValue(path, lpValueName)) < 0) return ERROR_FILE_NOT_FOUND;
    dropLine(i);
    save();
    return 0;
}

int RegCloseKey(int hKey)
{
    if (hKey >= (int)0x80000000 && hKey <= (int)0x80000002) return 0;
    if (hKey < 1 || hKey > 256 || !handle[hKey - 1]) return ERROR_INVALID_HANDLE;
    free(handle[hKey - 1]);
    handle[hKey - 1] = NULL;
    return 0;
}
