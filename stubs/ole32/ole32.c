/* Stand-in for the Windows shell link (ShellLink, CLSID 00021401-0000-0000-C000-000000000046)
 * that Mono reaches through CoCreateInstance in ole32.dll. Built as libole32.so and found through
 * LD_LIBRARY_PATH. In place of Windows' binary .lnk, IPersistFile.Save writes a small text file
 * with the link's target path, working directory and description. */
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t HRESULT;
typedef uint16_t WCHAR;
typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;

#define S_OK 0
#define E_NOINTERFACE ((HRESULT)0x80004002)
#define E_POINTER ((HRESULT)0x80004003)
#define E_FAIL ((HRESULT)0x80004005)
#define E_OUTOFMEMORY ((HRESULT)0x8007000E)
#define CLASS_E_NOAGGREGATION ((HRESULT)0x80040110)
#define REGDB_E_CLASSNOTREG ((HRESULT)0x80040154)

static const GUID CLSID_ShellLink = {0x00021401, 0, 0, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IUnknown = {0x00000000, 0, 0, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IShellLinkW = {0x000214F9, 0, 0, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IPersistFile = {0x0000010B, 0, 0, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};

typedef void (*Method)(void);

typedef struct {
    const Method *shellLinkVtbl;   /* IShellLinkW, also IUnknown */
    const Method *persistFileVtbl; /* IPersistFile */
    uint32_t refs;
    char *path, *workingDirectory, *description;
} ShellLink;

static ShellLink *FromPersistFile(void *self) { return (ShellLink *)((char *)self - offsetof(ShellLink, persistFileVtbl)); }

/* UTF-16 to a new UTF-8 string. */
static char *Utf8(const WCHAR *s)
{
    size_t n = 0;
    while (s[n]) n++;
    char *out = malloc(n * 3 + 1), *p = out;
    if (!out) return NULL;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) *p++ = (char)c;
        else if (c < 0x800) { *p++ = (char)(0xC0 | c >> 6); *p++ = (char)(0x80 | (c & 0x3F)); }
        else if (c < 0x10000) { *p++ = (char)(0xE0 | c >> 12); *p++ = (char)(0x80 | (c >> 6 & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
        else { *p++ = (char)(0xF0 | c >> 18); *p++ = (char)(0x80 | (c >> 12 & 0x3F)); *p++ = (char)(0x80 | (c >> 6 & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
    }
    *p = 0;
    return out;
}

static HRESULT Keep(char **field, const WCHAR *value)
{
    char *copy = value ? Utf8(value) : NULL;
    if (value && !copy) return E_OUTOFMEMORY;
    free(*field);
    *field = copy;
    return S_OK;
}

static HRESULT QueryInterface(ShellLink *link, const GUID *iid, void **ppv)
{
    if (!ppv) return E_POINTER;
    if (!memcmp(iid, &IID_IUnknown, sizeof(GUID)) || !memcmp(iid, &IID_IShellLinkW, sizeof(GUID)))
        *ppv = &link->shellLinkVtbl;
    else if (!memcmp(iid, &IID_IPersistFile, sizeof(GUID)))
        *ppv = &link->persistFileVtbl;
    else {
        *ppv = NULL;
        return E_NOINTERFACE;
    }
    link->refs++;
    return S_OK;
}

static uint32_t Release(ShellLink *link)
{
    uint32_t refs = --link->refs;
    if (refs == 0) {
        free(link->path);
        free(link->workingDirectory);
        free(link->description);
        free(link);
    }
    return refs;
}

static HRESULT LinkQueryInterface(ShellLink *self, const GUID *iid, void **ppv) { return QueryInterface(self, iid, ppv); }
static uint32_t LinkAddRef(ShellLink *self) { return ++self->refs; }
static uint32_t LinkRelease(ShellLink *self) { return Release(self); }
static HRESULT SetDescription(ShellLink *self, const WCHAR *name) { return Keep(&self->description, name); }
static HRESULT SetWorkingDirectory(ShellLink *self, const WCHAR *dir) { return Keep(&self->workingDirectory, dir); }
static HRESULT SetPath(ShellLink *self, const WCHAR *file) { return Keep(&self->path, file); }
static HRESULT Nothing(void) { return S_OK; }
#define NOTHING ((Method)Nothing)

static HRESULT FileQueryInterface(void *self, const GUID *iid, void **ppv) { return QueryInterface(FromPersistFile(self), iid, ppv); }
static uint32_t FileAddRef(void *self) { return ++FromPersistFile(self)->refs; }
static uint32_t FileRelease(void *self) { return Release(FromPersistFile(self)); }

static HRESULT Save(void *self, const WCHAR *fileName, int remember)
{
    ShellLink *link = FromPersistFile(self);
    (void)remember;
    if (!fileName) return E_POINTER;
    char *name = Utf8(fileName);
    FILE *f = name ? fopen(name, "w") : NULL;
    free(name);
    if (!f) return E_FAIL;
    fprintf(f, "Target=%s\nWorkingDirectory=%s\nDescription=%s\n", link->path ? link->path : "",
            link->workingDirectory ? link->workingDirectory : "", link->description ? link->description : "");
    return fclose(f) == 0 ? S_OK : E_FAIL;
}

/* Slots in the order of IShellLinkW and IPersistFile; what Form1 never calls does nothing. */
static const Method shellLinkMethods[21] = {
    (Method)LinkQueryInterface, (Method)LinkAddRef, (Method)LinkRelease,
    NOTHING, NOTHING, NOTHING, NOTHING,     /* GetPath, GetIDList, SetIDList, GetDescription */
    (Method)SetDescription, NOTHING,        /* SetDescription, GetWorkingDirectory */
    (Method)SetWorkingDirectory,
    NOTHING, NOTHING, NOTHING, NOTHING,     /* GetArguments, SetArguments, GetHotkey, SetHotkey */
    NOTHING, NOTHING, NOTHING, NOTHING,     /* GetShowCmd, SetShowCmd, GetIconLocation, SetIconLocation */
    NOTHING, NOTHING,                       /* SetRelativePath, Resolve */
    (Method)SetPath};
static const Method persistFileMethods[9] = {
    (Method)FileQueryInterface, (Method)FileAddRef, (Method)FileRelease,
    NOTHING, NOTHING, NOTHING,              /* GetClassID, IsDirty, Load */
    (Method)Save, NOTHING, NOTHING};        /* Save, SaveCompleted, GetCurFile */

HRESULT CoCreateInstance(const GUID *clsid, void *outer, uint32_t context, const GUID *iid, void **ppv)
{
    (void)context;
    if (!ppv) return E_POINTER;
    *ppv = NULL;
    if (memcmp(clsid, &CLSID_ShellLink, sizeof(GUID))) return REGDB_E_CLASSNOTREG;
    if (outer) return CLASS_E_NOAGGREGATION;
    ShellLink *link = calloc(1, sizeof(ShellLink));
    if (!link) return E_OUTOFMEMORY;
    link->shellLinkVtbl = shellLinkMethods;
    link->persistFileVtbl = persistFileMethods;
    link->refs = 1;
    HRESULT hr = QueryInterface(link, iid, ppv);
    Release(link);
    return hr;
}
