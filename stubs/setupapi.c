/* Stand-in for Windows' setupapi.dll and devmgr.dll, which can't be had here: gcc builds this file
 * into libsetupapi.so, libdevmgr.so and libadvapi32.so, the names Mono finds for those DLLs. It holds
 * only the functions the program calls, RegQueryValueExW for stubs/RegistryKey.vb and RegCloseKey for
 * Mono's SafeRegistryHandle.
 * The devices are read from the UTF-8 text file that the environment variable SETUPAPI_DEVICES
 * names, one device a line, tab-separated: setup class GUID ({4D36E978-...}), present (1 or 0),
 * PortName, maker, description, friendly name, device instance ID. A device whose PortName is
 * empty has no device registry key. */
#include <iconv.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define INVALID_HANDLE 0xFFFFFFFFu
#define DIGCF_PRESENT 0x2
#define MAX_SETS 64
#define MAX_KEYS 64

enum { PORTNAME, MFG, DESCRIPTION, FRIENDLYNAME, INSTANCEID, FIELDS };

typedef struct {
    uint32_t cbSize;
    unsigned char ClassGuid[16];
    uint32_t DevInst;
    uintptr_t Reserved;
} SP_DEVINFO_DATA;

typedef struct {
    unsigned char guid[16];
    char *field[FIELDS];
} Device;

typedef struct {
    int used, count;
    Device *dev;
} DeviceSet;

static DeviceSet sets[MAX_SETS];
static char *keys[MAX_KEYS];

/* "{4D36E978-E325-11CE-BFC1-08002BE10318}" in the byte order of a .NET Guid */
static int parse_guid(const char *s, unsigned char *g)
{
    struct { uint32_t a; uint16_t b, c; unsigned char d[8]; } v;
    if (sscanf(s, "{%8x-%4hx-%4hx-%2hhx%2hhx-%2hhx%2hhx%2hhx%2hhx%2hhx%2hhx}", &v.a, &v.b, &v.c,
               &v.d[0], &v.d[1], &v.d[2], &v.d[3], &v.d[4], &v.d[5], &v.d[6], &v.d[7]) != 11)
        return 0;
    memcpy(g, &v, 16);
    return 1;
}

/* The devices of class guid (any class when guid is NULL), only the present ones when
 * present_only; -1 when the device list can't be read. */
static int load(const unsigned char *guid, int present_only, Device **out)
{
    const char *path = getenv("SETUPAPI_DEVICES");
    FILE *f = path ? fopen(path, "r") : NULL;
    char *line = NULL, *p, *col[FIELDS + 2];
    size_t size = 0;
    int count = 0, n;
    Device d;

    if (!f)
        return -1;
    *out = NULL;
    while (getline(&line, &size, f) >= 0) {
        line[strcspn(line, "\r\n")] = 0;
        for (p = line, n = 0; p && n < FIELDS + 2; n++)
            col[n] = strsep(&p, "\t");
        if (n < FIELDS + 2 || !parse_guid(col[0], d.guid))
            continue;
        if ((guid && memcmp(guid, d.guid, 16)) || (present_only && strcmp(col[1], "1")))
            continue;
        for (n = 0; n < FIELDS; n++)
            d.field[n] = strdup(col[n + 2]);
        *out = realloc(*out, (count + 1) * sizeof(Device));
        (*out)[count++] = d;
    }
    free(line);
    fclose(f);
    return count;
}

static void release(Device *dev, int count)
{
    for (int i = 0; i < count; i++)
        for (int n = 0; n < FIELDS; n++)
            free(dev[i].field[n]);
    free(dev);
}

static Device *find(uint32_t set, const SP_DEVINFO_DATA *data)
{
    if (set < 1 || set > MAX_SETS || !sets[set - 1].used || data->DevInst >= (uint32_t)sets[set - 1].count)
        return NULL;
    return &sets[set - 1].dev[data->DevInst];
}

/* Writes s as NUL-terminated UTF-16LE when it fits in size bytes; returns the bytes it takes. */
static uint32_t put_utf16(const char *s, unsigned char *buffer, uint32_t size)
{
    size_t inleft = strlen(s), outleft = (inleft + 1) * 4;
    char *in = (char *)s, *tmp = malloc(outleft + 2), *out = tmp;
    iconv_t cd = iconv_open("UTF-16LE", "UTF-8");
    iconv(cd, &in, &inleft, &out, &outleft);
    iconv_close(cd);
    out[0] = out[1] = 0;
    uint32_t needed = (uint32_t)(out - tmp) + 2;
    if (buffer && needed <= size)
        memcpy(buffer, tmp, needed);
    free(tmp);
    return needed;
}

static char *from_utf16(const uint16_t *s)
{
    size_t n = 0;
    while (s[n])
        n++;
    size_t inleft = n * 2, outleft = n * 3;
    char *in = (char *)s, *result = malloc(outleft + 1), *out = result;
    iconv_t cd = iconv_open("UTF-8", "UTF-16LE");
    iconv(cd, &in, &inleft, &out, &outleft);
    iconv_close(cd);
    *out = 0;
    return result;
}

uint32_t SetupDiGetClassDevsW(const unsigned char *ClassGuid, const char *Enumerator, uint32_t hwndParent, uint32_t Flags)
{
    for (int i = 0; i < MAX_SETS; i++) {
        if (sets[i].used)
            continue;
        sets[i].count = load(ClassGuid, Flags & DIGCF_PRESENT, &sets[i].dev);
        if (sets[i].count < 0)
            return INVALID_HANDLE;
        sets[i].used = 1;
        return i + 1;
    }
    return INVALID_HANDLE;
}

uint32_t SetupDiEnumDeviceInfo(uint32_t DeviceInfoSet, uint32_t MemberIndex, SP_DEVINFO_DATA *DeviceInfoData)
{
    DeviceInfoData->DevInst = MemberIndex;
    Device *d = find(DeviceInfoSet, DeviceInfoData);
    if (!d)
        return 0;
    memcpy(DeviceInfoData->ClassGuid, d->guid, 16);
    return 1;
}

uint32_t SetupDiDestroyDeviceInfoList(uint32_t DeviceInfoSet)
{
    if (DeviceInfoSet < 1 || DeviceInfoSet > MAX_SETS || !sets[DeviceInfoSet - 1].used)
        return 0;
    release(sets[DeviceInfoSet - 1].dev, sets[DeviceInfoSet - 1].count);
    sets[DeviceInfoSet - 1].used = 0;
    return 1;
}

uint32_t SetupDiOpenDevRegKey(uint32_t DeviceInfoSet, SP_DEVINFO_DATA *DeviceInfoData, uint32_t Scope,
                              uint32_t HwProfile, uint32_t KeyType, uint32_t samDesired)
{
    Device *d = find(DeviceInfoSet, DeviceInfoData);
    if (!d || !*d->field[PORTNAME])
        return INVALID_HANDLE;
    for (int k = 0; k < MAX_KEYS; k++)
        if (!keys[k]) {
            keys[k] = strdup(d->field[PORTNAME]);
            return k + 1;
        }
    return INVALID_HANDLE;
}

uint32_t SetupDiGetDeviceRegistryPropertyW(uint32_t DeviceInfoSet, SP_DEVINFO_DATA *DeviceInfoData, uint32_t Property,
                                           uint32_t *PropertyRegDataType, unsigned char *PropertyBuffer,
                                           uint32_t PropertyBufferSize, uint32_t *RequiredSize)
{
    Device *d = find(DeviceInfoSet, DeviceInfoData);
    int n = Property == 0 ? DESCRIPTION : Property == 11 ? MFG : Property == 12 ? FRIENDLYNAME : -1;
    if (!d || n < 0)
        return 0;
    *PropertyRegDataType = 1; /* REG_SZ */
    *RequiredSize = put_utf16(d->field[n], PropertyBuffer, PropertyBufferSize);
    return *RequiredSize <= PropertyBufferSize;
}

/* The sizes here count UTF-16 characters. */
uint32_t SetupDiGetDeviceInstanceIdW(uint32_t DeviceInfoSet, SP_DEVINFO_DATA *DeviceInfoData,
                                     unsigned char *DeviceInstanceIdBuffer, uint32_t DeviceInstanceIdBufferSize,
                                     uint32_t *RequiredSize)
{
    Device *d = find(DeviceInfoSet, DeviceInfoData);
    if (!d)
        return 0;
    *RequiredSize = put_utf16(d->field[INSTANCEID], DeviceInstanceIdBuffer, DeviceInstanceIdBufferSize * 2) / 2;
    return *RequiredSize <= DeviceInstanceIdBufferSize;
}

/* The key handles that SetupDiOpenDevRegKey gave hold one value, PortName. */
int32_t RegQueryValueExW(uintptr_t hKey, const uint16_t *lpValueName, uint32_t *lpReserved, uint32_t *lpType,
                         unsigned char *lpData, uint32_t *lpcbData)
{
    char *name = from_utf16(lpValueName);
    int found = hKey >= 1 && hKey <= MAX_KEYS && keys[hKey - 1] && !strcmp(name, "PortName");
    free(name);
    if (!found)
        return 2; /* ERROR_FILE_NOT_FOUND */
    *lpType = 1;
    uint32_t size = *lpcbData;
    *lpcbData = put_utf16(keys[hKey - 1], lpData, size);
    return *lpcbData <= size ? 0 : 234; /* ERROR_MORE_DATA */
}

int32_t RegCloseKey(uintptr_t hKey)
{
    if (hKey < 1 || hKey > MAX_KEYS || !keys[hKey - 1])
        return 6; /* ERROR_INVALID_HANDLE */
    free(keys[hKey - 1]);
    keys[hKey - 1] = NULL;
    return 0;
}

/* Instead of a property sheet: one line with the command line and, when the device named by
 * /DeviceID "..." is in the device list, its description, on standard output or appended to the
 * file that DEVMGR_LOG names. */
void DeviceProperties_RunDLLW(void *hwndStub, void *hAppInstance, const uint16_t *lpCmdLine, int nCmdShow)
{
    char *cmd = from_utf16(lpCmdLine), *id = strchr(cmd, '"'), *end;
    const char *log = getenv("DEVMGR_LOG");
    FILE *f = log ? fopen(log, "a") : stdout;
    Device *dev = NULL;
    int count = load(NULL, 0, &dev);

    fprintf(f, "DeviceProperties_RunDLL %s", cmd);
    if (id && (end = strchr(++id, '"'))) {
        *end = 0;
        for (int i = 0; i < count; i++)
            if (!strcmp(dev[i].field[INSTANCEID], id)) {
                fprintf(f, "\t%s", dev[i].field[DESCRIPTION]);
                break;
            }
    }
    fputc('\n', f);
    if (log)
        fclose(f);
    else
        fflush(f);
    release(dev, count);
    free(cmd);
}
