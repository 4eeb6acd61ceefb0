/* Stand-in for Windows' shell32.dll: SHGetFileInfoW only, for Native.IconKey.
   It names file types the way Windows does ("Dateiordner", "TXT-Datei"), leaves the
   name empty without an extension, and gives no icon (hIcon 0). */
#include <stdint.h>
#include <string.h>

typedef uint16_t WCHAR;

typedef struct {
    void *hIcon;
    int32_t iIcon;
    uint32_t dwAttributes;
    WCHAR szDisplayName[260];
    WCHAR szTypeName[80];
} SHFILEINFOW;

#define FILE_ATTRIBUTE_DIRECTORY 0x10

static void put(WCHAR *dest, int max, const char *text)
{
    int i = 0;
    for (; text[i] && i < max - 1; i++) dest[i] = (unsigned char)text[i];
    dest[i] = 0;
}

uintptr_t SHGetFileInfoW(const WCHAR *path, uint32_t attributes, SHFILEINFOW *info, uint32_t size, uint32_t flags)
{
    (void)flags;
    memset(info, 0, size < sizeof *info ? size : sizeof *info);
    if (attributes & FILE_ATTRIBUTE_DIRECTORY) {
        put(info->szTypeName, 80, "Dateiordner");
        return 1;
    }
    const WCHAR *dot = 0;
    for (const WCHAR *p = path; p && *p; p++)
        if (*p == '.') dot = p;
        else if (*p == '/' || *p == '\\') dot = 0;
    if (dot && dot[1]) {
        int n = 0;
        for (const WCHAR *p = dot + 1; *p && n < 70; p++, n++)
            info->szTypeName[n] = (*p >= 'a' && *p <= 'z') ? *p - 'a' + 'A' : *p;
        put(info->szTypeName + n, 80 - n, "-Datei");
    }
    return 1;
}
