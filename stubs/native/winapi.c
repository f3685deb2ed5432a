/* Stand-in for the Windows DLLs that the logbook declares (kernel32, user32, shell32, dwmapi),
 * which do not exist under Mono on Linux. Twigger.exe.config maps those DLL names to this library.
 * kernel32: GetPrivateProfileStringA / WritePrivateProfileStringA read and write the INI file for
 * real (section and key names case-insensitive, backslashes in the path taken as slashes).
 * user32: SendMessage, ReleaseCapture, SetForegroundWindow do nothing (no Win32 windows here).
 * shell32: ShellExecute only prints what it was asked to open to stderr.
 * dwmapi: DwmSetWindowAttribute does nothing and reports success.
 * Build: gcc -shared -fPIC -O2 -o libwinapi.so winapi.c
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* The path with backslashes as slashes, in a new string (the caller's string is left alone:
 * Mono copies a VB ByVal String back to the caller). */
static char *MapPath(const char *path)
{
    char *p = strdup(path);
    for (char *c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* The whole file, NUL-terminated; an empty string when it does not exist. */
static char *LoadFile(const char *path, size_t *len)
{
    char *data = NULL;
    long size = 0;
    FILE *f = fopen(path, "rb");
    if (f && fseek(f, 0, SEEK_END) == 0 && (size = ftell(f)) > 0 && fseek(f, 0, SEEK_SET) == 0) {
        data = malloc(size + 1);
        size = (long)fread(data, 1, size, f);
    }
    if (f)
        fclose(f);
    if (!data) {
        data = malloc(1);
        size = 0;
    }
    data[size] = 0;
    *len = size;
    return data;
}

/* Bounds of the text in [s, e) without the blanks around it. */
static void Trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s))
        (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1]))
        (*e)--;
}

static int SameName(const char *s, const char *e, const char *name)
{
    Trim(&s, &e);
    return strlen(name) == (size_t)(e - s) && strncasecmp(s, name, e - s) == 0;
}

/* One pass over the lines of an INI text. Finds the first [section]; inside it the line of key
 * (keyStart, keyEnd: that line with its line end) or, when key is missing, the place after the
 * last non-blank line of the section (insertAt). Returns 1 when the section exists. */
static int FindKey(const char *data, size_t len, const char *section, const char *key,
                   size_t *keyStart, size_t *keyEnd, size_t *insertAt)
{
    int inSection = 0, found = 0;
    *keyStart = *keyEnd = (size_t)-1;
    for (size_t pos = 0; pos < len;) {
        const char *s = data + pos, *e = memchr(s, '\n', len - pos);
        size_t next = e ? (size_t)(e - data) + 1 : len;
        if (!e)
            e = data + len;
        const char *ts = s, *te = e;
        Trim(&ts, &te);
        if (ts < te && *ts == '[') {
            if (inSection)
                break;
            const char *close = memchr(ts, ']', te - ts);
            if (close && SameName(ts + 1, close, section)) {
                inSection = found = 1;
                *insertAt = next;
            }
        } else if (inSection && ts < te) {
            *insertAt = next;
            const char *eq = memchr(ts, '=', te - ts);
            if (eq && SameName(ts, eq, key)) {
                *keyStart = pos;
                *keyEnd = next;
                break;
            }
        }
        pos = next;
    }
    return found;
}

/* Number of UTF-16 units in the first n bytes of UTF-8 text: what Mono makes of the bytes, so
 * the count fits the caller's Substring(0, count) also for non-ASCII values. */
static int Utf16Length(const char *s, size_t n)
{
    int count = 0;
    for (size_t i = 0; i < n; i++) {
        unsigned char c = (unsigned char)s[i];
        if ((c & 0xC0) != 0x80)
            count += c >= 0xF0 ? 2 : 1;
    }
    return count;
}

/* Copies the value of key in section (or lpDefault) into the buffer, cut to nSize - 1 bytes;
 * surrounding blanks and one pair of enclosing quotes are removed, as Windows does. Returns the
 * length copied. (Windows' lists of names for a NULL section or key are not used by the program.) */
int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                             char *lpReturnedString, int nSize, const char *lpFileName)
{
    if (!lpReturnedString || nSize <= 0)
        return 0;
    const char *s = lpDefault ? lpDefault : "", *e = s + strlen(s);
    char *data = NULL;
    if (lpAppName && lpKeyName && lpFileName) {
        char *path = MapPath(lpFileName);
        size_t len, keyStart, keyEnd, insertAt;
        data = LoadFile(path, &len);
        free(path);
        if (FindKey(data, len, lpAppName, lpKeyName, &keyStart, &keyEnd, &insertAt) &&
            keyStart != (size_t)-1) {
            s = (const char *)memchr(data + keyStart, '=', keyEnd - keyStart) + 1;
            e = data + keyEnd;
            Trim(&s, &e);
            if (e - s >= 2 && (*s == '"' || *s == '\'') && e[-1] == *s) {
                s++;
                e--;
            }
        }
    }
    Trim(&s, &e);
    size_t n = (size_t)(e - s);
    if (n > (size_t)nSize - 1) {
        n = nSize - 1;
        while (n > 0 && ((unsigned char)s[n] & 0xC0) == 0x80)
            n--; /* no cut through a UTF-8 character */
    }
    memmove(lpReturnedString, s, n);
    lpReturnedString[n] = 0;
    int result = Utf16Length(lpReturnedString, n);
    free(data);
    return result;
}

static void PutText(FILE *f, const char *s, size_t n)
{
    if (n)
        fwrite(s, 1, n, f);
}

/* Writes key=value into section of the file, creating file and section as needed and replacing
 * the key's line where it exists; other lines stay as they are. Returns nonzero on success.
 * (Windows' deletions by a NULL key or value are not used by the program; Mono would throw on
 * the way back from such a call anyway.) */
int WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString,
                               const char *lpFileName)
{
    if (!lpAppName || !lpKeyName || !lpString || !lpFileName)
        return 0;
    char *path = MapPath(lpFileName);
    size_t len, keyStart, keyEnd, insertAt;
    char *data = LoadFile(path, &len);
    int hasSection = FindKey(data, len, lpAppName, lpKeyName, &keyStart, &keyEnd, &insertAt);
    const char *eol = (len == 0 || strstr(data, "\r\n")) ? "\r\n" : "\n";
    size_t cut = keyStart != (size_t)-1 ? keyStart : hasSection ? insertAt : len;
    size_t rest = keyStart != (size_t)-1 ? keyEnd : cut;
    int ok = 0;
    FILE *f = fopen(path, "wb");
    if (f) {
        PutText(f, data, cut);
        if (cut > 0 && data[cut - 1] != '\n')
            fputs(eol, f);
        if (!hasSection)
            fprintf(f, "[%s]%s", lpAppName, eol);
        fprintf(f, "%s=%s%s", lpKeyName, lpString, eol);
        PutText(f, data + rest, len - rest);
        ok = fclose(f) == 0;
    }
    free(data);
    free(path);
    return ok;
}

/* user32: the mini window's drag (ReleaseCapture, then WM_NCLBUTTONDOWN by SendMessage) and
 * SetForegroundWindow have no Win32 window to act on. */
int SendMessage(void *hWnd, int msg, int wParam, int lParam)
{
    return 0;
}

int ReleaseCapture(void)
{
    return 1;
}

int SetForegroundWindow(void *hWnd)
{
    return 1;
}

/* shell32: About and the update window open the web site; here it is only printed. A value
 * above 32 means success. */
int ShellExecute(void *hWnd, const char *lpOperation, const char *lpFile, const char *lpParameters,
                 const char *lpDirectory, int nShowCmd)
{
    fprintf(stderr, "ShellExecute: %s %s\n", lpOperation ? lpOperation : "open",
            lpFile ? lpFile : "");
    fflush(stderr);
    return 42;
}

/* dwmapi: the dark title bar, called only when the Windows build number is found in the
 * registry; 0 is success. */
int DwmSetWindowAttribute(void *hwnd, int attr, const void *attrValue, int attrSize)
{
    return 0;
}
