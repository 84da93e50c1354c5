/* Stand-in for the setupapi.dll and advapi32.dll calls of Usb.vb (GetUsbDevicePort). Built twice,
 * as libsetupapi.so and libadvapi32.so, which Mono loads for "setupapi.dll" and "advapi32.dll".
 * The USB devices present are the ones a running device stand-in has registered: one file
 * <dir>/COM<n> a device, dir being $USB_DEVICE_DIR or /tmp/usb-devices, holding lines
 *   Pid=<process id>   HardwareID=<id> (one line per id)   PortName=COM<n>
 * A file whose process is gone is not a present device. DevInst and the registry key handle of
 * a device are its number n. */
#include <dirent.h>
#include <errno.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_DATA 13
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define SPDRP_HARDWAREID 1
#define REG_SZ 1
#define REG_MULTI_SZ 7
#define MAX_SETS 16
#define MAX_DEVICES 64

typedef struct {
    int cbSize;
    unsigned char ClassGuid[16];
    int DevInst;
    int Reserved;
} SP_DEVINFO_DATA;

static const char *device_dir(void)
{
    const char *d = getenv("USB_DEVICE_DIR");
    return d && *d ? d : "/tmp/usb-devices";
}

/* Reads the registration of device n; NULL when it is missing or its process is gone. */
static char *read_device(int n)
{
    char path[4096];
    snprintf(path, sizeof path, "%s/COM%d", device_dir(), n);
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    char *s = calloc(1, 65536);
    fread(s, 1, 65535, f);
    fclose(f);
    char *pid = strstr(s, "Pid=");
    if (!pid || (kill(atoi(pid + 4), 0) != 0 && errno != EPERM)) {
        free(s);
        return NULL;
    }
    return s;
}

/* Appends the values of every line "name=value" of s to out as a multi-string; returns its
 * length with the terminating nulls, or 0 when there is none. */
static int values(const char *s, const char *name, char *out, int multi)
{
    int len = 0, n = (int)strlen(name);
    for (const char *p = s; *p; ) {
        const char *e = strchr(p, '\n');
        if (!e) e = p + strlen(p);
        if (e - p > n && p[n] == '=' && strncasecmp(p, name, n) == 0) {
            int l = (int)(e - p - n - 1);
            if (l > 0 && p[n + 1 + l - 1] == '\r') l--;
            memcpy(out + len, p + n + 1, l);
            len += l;
            out[len++] = 0;
            if (!multi) return len;
        }
        p = *e ? e + 1 : e;
    }
    if (len && multi) out[len++] = 0;
    return len;
}

static struct { int used, count, dev[MAX_DEVICES]; } sets[MAX_SETS];

int SetupDiGetClassDevsA(int guid, const char *enumerator, int hwnd, int flags)
{
    int h;
    for (h = 0; h < MAX_SETS && sets[h].used; h++) ;
    if (h == MAX_SETS) {
        errno = ERROR_INVALID_HANDLE;
        return -1;
    }
    sets[h].used = 1;
    sets[h].count = 0;
    DIR *d = opendir(device_dir());
    struct dirent *e;
    while (d && (e = readdir(d)) && sets[h].count < MAX_DEVICES) {
        int n;
        char prefix[256], ids[65536];
        if (sscanf(e->d_name, "COM%d", &n) != 1)
            continue;
        char *s = read_device(n);
        snprintf(prefix, sizeof prefix, "%s\\", enumerator ? enumerator : "");
        if (s && values(s, "HardwareID", ids, 0) && strncasecmp(ids, prefix, strlen(prefix)) == 0)
            sets[h].dev[sets[h].count++] = n;
        free(s);
    }
    if (d) closedir(d);
    return h + 1;
}

int SetupDiDestroyDeviceInfoList(int h)
{
    if (h < 1 || h > MAX_SETS || !sets[h - 1].used) {
        errno = ERROR_INVALID_HANDLE;
        return 0;
    }
    sets[h - 1].used = 0;
    return 1;
}

int SetupDiEnumDeviceInfo(int h, int index, SP_DEVINFO_DATA *data)
{
    if (h < 1 || h > MAX_SETS || !sets[h - 1].used) {
        errno = ERROR_INVALID_HANDLE;
        return 0;
    }
    if (index < 0 || index >= sets[h - 1].count) {
        errno = ERROR_NO_MORE_ITEMS;
        return 0;
    }
    memset(data->ClassGuid, 0, sizeof data->ClassGuid);
    data->DevInst = sets[h - 1].dev[index];
    return 1;
}

int SetupDiGetDeviceRegistryPropertyA(int h, SP_DEVINFO_DATA *data, int property, int *type,
                                      char *buffer, int size, int *required)
{
    char ids[65536];
    char *s = read_device(data->DevInst);
    int len = s && property == SPDRP_HARDWAREID ? values(s, "HardwareID", ids, 1) : 0;
    free(s);
    if (!len) {
        errno = ERROR_INVALID_DATA;
        return 0;
    }
    if (required) *required = len;
    if (!buffer || size < len) {
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    memcpy(buffer, ids, len);
    if (type) *type = REG_MULTI_SZ;
    return 1;
}

int SetupDiOpenDevRegKey(int h, SP_DEVINFO_DATA *data, int scope, int profile, int keytype, int sam)
{
    char *s = read_device(data->DevInst);
    if (!s) {
        errno = ERROR_FILE_NOT_FOUND;
        return -1;
    }
    free(s);
    return data->DevInst;
}

int RegQueryValueExA(int key, const char *name, int reserved, int *type, char *data, int *size)
{
    char value[65536];
    char *s = read_device(key);
    int len = s ? values(s, name, value, 0) : 0;
    free(s);
    if (!len)
        return ERROR_FILE_NOT_FOUND;
    int room = size ? *size : 0;
    if (size) *size = len;
    if (type) *type = REG_SZ;
    if (!data)
        return 0;
    if (room < len)
        return ERROR_MORE_DATA;
    memcpy(data, value, len);
    return 0;
}

int RegCloseKey(int key)
{
    return 0;
}
