/* Stand-in for Windows' ole32.dll: CoCreateInstance only, with two small COM objects that
   Native.vb creates: TaskbarList (ITaskbarList3, progress calls succeed and do nothing) and
   ShellLink (IShellLinkW keeps its values, IPersistFile.Save writes them as a small text
   shortcut). Mono calls QueryInterface, the methods and Release through the vtables, whose
   order follows the interfaces declared in Native.vb. */
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t HRESULT;
typedef uint16_t WCHAR;
typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;

#define S_OK 0
#define E_NOTIMPL ((HRESULT)0x80004001)
#define E_NOINTERFACE ((HRESULT)0x80004002)
#define E_FAIL ((HRESULT)0x80004005)
#define REGDB_E_CLASSNOTREG ((HRESULT)0x80040154)

static const GUID IID_IUnknown = {0x00000000, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_ITaskbarList3 = {0xea1afb91, 0x9e28, 0x4b86, {0x90, 0xe9, 0x9e, 0x9f, 0x8a, 0x5e, 0xef, 0xaf}};
static const GUID IID_IShellLinkW = {0x000214F9, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IPersistFile = {0x0000010b, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID CLSID_TaskbarList = {0x56FDF344, 0xFD6D, 0x11d0, {0x95, 0x8A, 0x00, 0x60, 0x97, 0xC9, 0xA0, 0x90}};
static const GUID CLSID_ShellLink = {0x00021401, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};

static int same(const GUID *a, const GUID *b) { return memcmp(a, b, sizeof(GUID)) == 0; }

static HRESULT reserved(void *self) { (void)self; return E_NOTIMPL; }

/* ---- TaskbarList ---- */

typedef struct { void **vtbl; int refs; } TaskbarList;

static HRESULT tb_query(TaskbarList *self, const GUID *iid, void **out)
{
    if (same(iid, &IID_IUnknown) || same(iid, &IID_ITaskbarList3)) {
        self->refs++;
        *out = self;
        return S_OK;
    }
    *out = NULL;
    return E_NOINTERFACE;
}
static uint32_t tb_addref(TaskbarList *self) { return ++self->refs; }
static uint32_t tb_release(TaskbarList *self)
{
    int n = --self->refs;
    if (n == 0) free(self);
    return n;
}
static HRESULT tb_ok(void *self) { (void)self; return S_OK; }
static HRESULT tb_value(void *self, void *hwnd, uint64_t done, uint64_t total) { (void)self; (void)hwnd; (void)done; (void)total; return S_OK; }
static HRESULT tb_state(void *self, void *hwnd, int32_t state) { (void)self; (void)hwnd; (void)state; return S_OK; }

/* HrInit, AddTab, DeleteTab, ActivateTab, SetActiveAlt, MarkFullscreenWindow,
   SetProgressValue, SetProgressState */
static void *tb_vtbl[] = {tb_query, tb_addref, tb_release, tb_ok, reserved, reserved, reserved,
                          reserved, reserved, tb_value, tb_state};

/* ---- ShellLink ---- */

enum { PATH, ARGUMENTS, WORKDIR, DESCRIPTION, ICON, FIELDS };

typedef struct {
    void **link_vtbl;
    void **persist_vtbl;
    int refs;
    WCHAR *field[FIELDS];
    int icon_index;
} ShellLink;

static ShellLink *from_persist(void *p) { return (ShellLink *)((char *)p - offsetof(ShellLink, persist_vtbl)); }

static HRESULT sl_query(ShellLink *self, const GUID *iid, void **out)
{
    if (same(iid, &IID_IUnknown) || same(iid, &IID_IShellLinkW)) *out = &self->link_vtbl;
    else if (same(iid, &IID_IPersistFile)) *out = &self->persist_vtbl;
    else { *out = NULL; return E_NOINTERFACE; }
    self->refs++;
    return S_OK;
}
static uint32_t sl_addref(ShellLink *self) { return ++self->refs; }
static uint32_t sl_release(ShellLink *self)
{
    int n = --self->refs;
    if (n == 0) {
        for (int i = 0; i < FIELDS; i++) free(self->field[i]);
        free(self);
    }
    return n;
}

static HRESULT keep(ShellLink *self, int which, const WCHAR *text)
{
    size_t n = 0;
    while (text && text[n]) n++;
    WCHAR *copy = malloc((n + 1) * sizeof(WCHAR));
    if (!copy) return E_FAIL;
    if (n) memcpy(copy, text, n * sizeof(WCHAR));
    copy[n] = 0;
    free(self->field[which]);
    self->field[which] = copy;
    return S_OK;
}
static HRESULT sl_description(ShellLink *self, const WCHAR *s) { return keep(self, DESCRIPTION, s); }
static HRESULT sl_workdir(ShellLink *self, const WCHAR *s) { return keep(self, WORKDIR, s); }
static HRESULT sl_arguments(ShellLink *self, const WCHAR *s) { return keep(self, ARGUMENTS, s); }
static HRESULT sl_icon(ShellLink *self, const WCHAR *s, int32_t index) { self->icon_index = index; return keep(self, ICON, s); }
static HRESULT sl_path(ShellLink *self, const WCHAR *s) { return keep(self, PATH, s); }

/* GetPath, GetIDList, SetIDList, GetDescription, SetDescription, GetWorkingDirectory,
   SetWorkingDirectory, GetArguments, SetArguments, GetHotkey, SetHotkey, GetShowCmd,
   SetShowCmd, GetIconLocation, SetIconLocation, SetRelativePath, Resolve, SetPath */
static void *sl_vtbl[] = {sl_query, sl_addref, sl_release, reserved, reserved, reserved, reserved,
                          sl_description, reserved, sl_workdir, reserved, sl_arguments, reserved,
                          reserved, reserved, reserved, reserved, sl_icon, reserved, reserved, sl_path};

/* UTF-16 text as UTF-8, in a buffer the caller frees. */
static char *utf8(const WCHAR *s)
{
    size_t n = 0;
    while (s && s[n]) n++;
    char *out = malloc(n * 3 + 1), *o = out;
    if (!out) return NULL;
    for (; s && *s; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000) c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) *o++ = c;
        else if (c < 0x800) { *o++ = 0xC0 | c >> 6; *o++ = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { *o++ = 0xE0 | c >> 12; *o++ = 0x80 | (c >> 6 & 0x3F); *o++ = 0x80 | (c & 0x3F); }
        else { *o++ = 0xF0 | c >> 18; *o++ = 0x80 | (c >> 12 & 0x3F); *o++ = 0x80 | (c >> 6 & 0x3F); *o++ = 0x80 | (c & 0x3F); }
    }
    *o = 0;
    return out;
}

static HRESULT pf_query(void *p, const GUID *iid, void **out) { return sl_query(from_persist(p), iid, out); }
static uint32_t pf_addref(void *p) { return sl_addref(from_persist(p)); }
static uint32_t pf_release(void *p) { return sl_release(from_persist(p)); }
static HRESULT pf_save(void *p, const WCHAR *file, int32_t remember)
{
    (void)remember;
    ShellLink *self = from_persist(p);
    static const char *names[FIELDS] = {"Target", "Arguments", "WorkingDirectory", "Description", "Icon"};
    char *path = utf8(file);
    FILE *f = path ? fopen(path, "w") : NULL;
    free(path);
    if (!f) return E_FAIL;
    fputs("[Shortcut]\n", f);
    for (int i = 0; i < FIELDS; i++) {
        char *value = utf8(self->field[i]);
        fprintf(f, i == ICON ? "%s=%s,%d\n" : "%s=%s\n", names[i], value ? value : "", self->icon_index);
        free(value);
    }
    return fclose(f) == 0 ? S_OK : E_FAIL;
}

/* GetClassID, IsDirty, Load, Save, SaveCompleted, GetCurFile */
static void *pf_vtbl[] = {pf_query, pf_addref, pf_release, reserved, reserved, reserved, pf_save, reserved, reserved};

HRESULT CoCreateInstance(const GUID *clsid, void *outer, uint32_t context, const GUID *iid, void **out)
{
    (void)outer; (void)context;
    *out = NULL;
    if (same(clsid, &CLSID_TaskbarList)) {
        TaskbarList *o = calloc(1, sizeof *o);
        if (!o) return E_FAIL;
        o->vtbl = tb_vtbl;
        HRESULT hr = tb_query(o, iid, out);
        if (hr != S_OK) free(o);
        return hr;
    }
    if (same(clsid, &CLSID_ShellLink)) {
        ShellLink *o = calloc(1, sizeof *o);
        if (!o) return E_FAIL;
        o->link_vtbl = sl_vtbl;
        o->persist_vtbl = pf_vtbl;
        HRESULT hr = sl_query(o, iid, out);
        if (hr != S_OK) free(o);
        return hr;
    }
    return REGDB_E_CLASSNOTREG;
}
