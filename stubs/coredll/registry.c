/*
 * Stand-in for coredll.dll's registry calls (RegOpenKeyExW, RegCreateKeyExW, RegQueryValueExW,
 * RegSetValueExW, RegCloseKey): a plain registry kept on disk so values last across runs. A key is a
 * folder under $COREDLL_REGISTRY (default ~/.coredll-registry), e.g. HKLM/software/fennovia; a value is
 * a file in it holding a 4-byte type then the data bytes. Names are case-insensitive (kept lower-case).
 * Key and value names arrive as UTF-8 (callers marshal them as Ansi); data is passed through as given.
 * HKCU\ControlPanel, present on every device, exists from the start.
 */
#include <ctype.h>
#include <errno.h>
#include <limits.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define MAX_KEYS 64

static char *open_keys[MAX_KEYS];

static const char *root_name(uint32_t root)
{
    switch (root) {
    case 0x80000000u: return "HKCR";
    case 0x80000001u: return "HKCU";
    case 0x80000002u: return "HKLM";
    case 0x80000003u: return "HKU";
    }
    return NULL;
}

/* Appends a name to a path, '\' becoming '/', lower-cased; "" (the default value) is "@". */
static void append(char *path, size_t size, const char *name)
{
    size_t n = strlen(path);
    if (!name || !*name) name = "@";
    if (n + 1 < size) path[n++] = '/';
    for (; *name && n + 1 < size; name++)
        path[n++] = *name == '\\' ? '/' : (char)tolower((unsigned char)*name);
    path[n] = 0;
}

static int mkdirs(char *path)
{
    char *p;
    for (p = path + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(path, 0755); *p = '/'; }
    return mkdir(path, 0755) == 0 || errno == EEXIST ? 0 : -1;
}

/* Folder of a key given a root or an open handle; NULL for an unknown handle. */
static int key_path(uint32_t hkey, const char *subkey, char *path, size_t size)
{
    const char *env = getenv("COREDLL_REGISTRY"), *root = root_name(hkey);
    struct stat st;
    if (root) {
        if (env && *env) snprintf(path, size, "%s", env);
        else snprintf(path, size, "%s/.coredll-registry", getenv("HOME") ? getenv("HOME") : "/tmp");
        if (stat(path, &st) != 0) {
            char seed[PATH_MAX];
            snprintf(seed, sizeof seed, "%s/HKCU/controlpanel", path);
            mkdirs(seed);
        }
        snprintf(path + strlen(path), size - strlen(path), "/%s", root);
    } else if (hkey >= 1 && hkey <= MAX_KEYS && open_keys[hkey - 1]) {
        snprintf(path, size, "%s", open_keys[hkey - 1]);
    } else {
        return -1;
    }
    if (subkey && *subkey) append(path, size, subkey);
    return 0;
}

static int new_handle(const char *path, int *result)
{
    int i;
    for (i = 0; i < MAX_KEYS; i++)
        if (!open_keys[i]) { open_keys[i] = strdup(path); *result = i + 1; return 0; }
    return ERROR_INVALID_HANDLE;
}

int RegOpenKeyExW(int hkey, const char *subkey, int options, int sam, int *result)
{
    char path[PATH_MAX];
    struct stat st;
    (void)options; (void)sam;
    if (key_path((uint32_t)hkey, subkey, path, sizeof path) != 0) return ERROR_INVALID_HANDLE;
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) return ERROR_FILE_NOT_FOUND;
    return new_handle(path, result);
}

int RegCreateKeyExW(int hkey, const char *subkey, int reserved, const char *cls, int options, int sam,
                    void *security, int *result, int *disposition)
{
    char path[PATH_MAX];
    struct stat st;
    int existed;
    (void)reserved; (void)cls; (void)options; (void)sam; (void)security;
    if (key_path((uint32_t)hkey, subkey, path, sizeof path) != 0) return ERROR_INVALID_HANDLE;
    existed = stat(path, &st) == 0 && S_ISDIR(st.st_mode);
    if (!existed && mkdirs(path) != 0) return ERROR_FILE_NOT_FOUND;
    if (disposition) *disposition = existed ? 2 : 1;
    return new_handle(path, result);
}

int RegCloseKey(int hkey)
{
    if (hkey < 1 || hkey > MAX_KEYS || !open_keys[hkey - 1]) return ERROR_INVALID_HANDLE;
    free(open_keys[hkey - 1]);
    open_keys[hkey - 1] = NULL;
    return 0;
}

int RegQueryValueExW(int hkey, const char *name, int reserved, int *type, unsigned char *data, int *cb)
{
    char path[PATH_MAX];
    unsigned char buf[65536];
    int32_t t;
    size_t n;
    FILE *f;
    (void)reserved;
    if (key_path((uint32_t)hkey, NULL, path, sizeof path) != 0) return ERROR_INVALID_HANDLE;
    append(path, sizeof path, name);
    if (!(f = fopen(path, "rb"))) return ERROR_FILE_NOT_FOUND;
    if (fread(&t, 4, 1, f) != 1) t = 0;
    n = fread(buf, 1, sizeof buf, f);
    fclose(f);
    if (type) *type = t;
    if (data && cb && (size_t)*cb < n) { *cb = (int)n; return ERROR_MORE_DATA; }
    if (data) memcpy(data, buf, n);
    if (cb) *cb = (int)n;
    return 0;
}

int RegSetValueExW(int hkey, const char *name, int reserved, int type, const unsigned char *data, int cb)
{
    char path[PATH_MAX];
    int32_t t = type;
    FILE *f;
    (void)reserved;
    if (key_path((uint32_t)hkey, NULL, path, sizeof path) != 0) return ERROR_INVALID_HANDLE;
    append(path, sizeof path, name);
    if (!(f = fopen(path, "wb"))) return ERROR_FILE_NOT_FOUND;
    fwrite(&t, 4, 1, f);
    if (data && cb > 0) fwrite(data, 1, (size_t)cb, f);
    return fclose(f) == 0 ? 0 : ERROR_FILE_NOT_FOUND;
}
