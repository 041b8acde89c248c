/*
 * Stand-in for the Windows API calls that this project's code declares with
 * `Declare ... Lib "kernel32"` / `Lib "user32"`, written for this project so that
 * those calls run under Mono on Linux (see Win32.dllmap.config for the mapping).
 *
 * kernel32: the INI-file (private profile) functions, doing real reads and writes
 * of the file with Windows' semantics: sections and keys matched without regard
 * to letter case, the first of duplicate sections/keys wins, blanks around keys
 * and values dropped, one pair of enclosing quotes dropped from a value, default
 * value with trailing blanks dropped, null-separated lists ended by a double null,
 * Windows' buffer-size rules and return values, the path used as given with
 * backslashes turned into '/'. Lines starting with ';' are comments. Files are
 * written with CRLF line ends. Strings are the bytes Mono passes (UTF-8).
 * On failure the error is left in errno, which Mono hands to Err.LastDllError:
 * access errors as 5 (ERROR_ACCESS_DENIED), a missing folder as 3.
 *
 * kernel32: GetTimeZoneInformation, read from the C library's time zone (the TZ
 * variable, else /etc/localtime): the biases and the yearly change-over rules
 * of this year as Windows gives them (SYSTEMTIME with no year: month, day of
 * the week, its occurrence in the month with 5 for the last, the wall-clock
 * time before the change). FindFirstFileA/FindClose for one file named by its
 * path (no wildcards), FileTimeToLocalFileTime and FileTimeToSystemTime.
 *
 * user32: plain stand-ins for the window calls; each does nothing and returns 0.
 */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>
#include <time.h>
#include <sys/stat.h>

#define EXPORT __attribute__((visibility("default")))

/* ---------- the file as a list of lines ---------- */

typedef struct {
    char **lines;
    int n, cap;
} ini_t;

static char *fix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static void ini_insert(ini_t *ini, int at, char *line)
{
    if (ini->n == ini->cap) {
        ini->cap = ini->cap ? ini->cap * 2 : 32;
        ini->lines = realloc(ini->lines, ini->cap * sizeof(char *));
    }
    memmove(ini->lines + at + 1, ini->lines + at, (ini->n - at) * sizeof(char *));
    ini->lines[at] = line;
    ini->n++;
}

static void ini_delete(ini_t *ini, int from, int to)
{
    int i;
    for (i = from; i < to; i++) free(ini->lines[i]);
    memmove(ini->lines + from, ini->lines + to, (ini->n - to) * sizeof(char *));
    ini->n -= to - from;
}

static void ini_free(ini_t *ini)
{
    ini_delete(ini, 0, ini->n);
    free(ini->lines);
}

/* Reads the file; a missing file gives no lines. */
static void ini_load(const char *file, ini_t *ini)
{
    char *path = fix_path(file), *data = NULL, *p, *e;
    FILE *f = fopen(path, "rb");
    long len = 0;

    memset(ini, 0, sizeof(*ini));
    free(path);
    if (!f) return;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    fseek(f, 0, SEEK_SET);
    data = malloc(len + 1);
    len = (long)fread(data, 1, len, f);
    fclose(f);
    data[len] = 0;
    for (p = data; p < data + len; p = e + 1) {
        e = strchr(p, '\n');
        if (!e) e = data + len;
        *e = 0;
        if (e > p && e[-1] == '\r') e[-1] = 0;
        ini_insert(ini, ini->n, strdup(p));
    }
    free(data);
}

static void set_error(int err)
{
    if (err == EACCES || err == EPERM || err == EROFS) errno = 5;   /* ERROR_ACCESS_DENIED */
    else if (err == ENOENT || err == ENOTDIR) errno = 3;            /* ERROR_PATH_NOT_FOUND */
    else errno = err;
}

/* Writes the file back; returns 1, or 0 with the error set. */
static int ini_save(const char *file, ini_t *ini)
{
    char *path = fix_path(file);
    FILE *f = fopen(path, "wb");
    int i, ok;

    free(path);
    if (!f) { set_error(errno); return 0; }
    for (i = 0; i < ini->n; i++) fprintf(f, "%s\r\n", ini->lines[i]);
    ok = fclose(f) == 0;
    if (!ok) set_error(errno);
    return ok;
}

/* ---------- reading lines ---------- */

static const char *skip_blanks(const char *s)
{
    while (*s == ' ' || *s == '\t') s++;
    return s;
}

static size_t trim_len(const char *s, size_t len)
{
    while (len && (s[len - 1] == ' ' || s[len - 1] == '\t')) len--;
    return len;
}

/* A "[name]" line: gives the trimmed name. */
static int is_section(const char *line, const char **name, size_t *len)
{
    const char *s = skip_blanks(line), *e;
    if (*s != '[') return 0;
    s = skip_blanks(s + 1);
    e = strchr(s, ']');
    if (!e) e = s + strlen(s);
    *name = s;
    *len = trim_len(s, e - s);
    return 1;
}

/* A "key=value" line (a line without '=' is a key with an empty value). */
static int is_key(const char *line, const char **key, size_t *klen, const char **val, size_t *vlen)
{
    const char *s = skip_blanks(line), *eq;
    if (*s == 0 || *s == ';' || *s == '[') return 0;
    eq = strchr(s, '=');
    *key = s;
    *klen = trim_len(s, eq ? (size_t)(eq - s) : strlen(s));
    if (eq) {
        *val = skip_blanks(eq + 1);
        *vlen = trim_len(*val, strlen(*val));
        if (*vlen >= 2 && ((*val)[0] == '"' || (*val)[0] == '\'') && (*val)[*vlen - 1] == (*val)[0]) {
            (*val)++;
            *vlen -= 2;
        }
    } else {
        *val = s + *klen;
        *vlen = 0;
    }
    return 1;
}

static int same(const char *a, size_t alen, const char *b)
{
    return alen == strlen(b) && strncasecmp(a, b, alen) == 0;
}

/* Index of the section's header line, or -1. */
static int find_section(ini_t *ini, const char *app)
{
    const char *name;
    size_t len;
    int i;
    for (i = 0; i < ini->n; i++)
        if (is_section(ini->lines[i], &name, &len) && same(name, len, skip_blanks(app)))
            return i;
    return -1;
}

/* Index of the line after the section's last line. */
static int section_end(ini_t *ini, int sec)
{
    const char *name;
    size_t len;
    int i;
    for (i = sec + 1; i < ini->n; i++)
        if (is_section(ini->lines[i], &name, &len)) break;
    return i;
}

static int find_key(ini_t *ini, int sec, const char *key)
{
    const char *k, *v;
    size_t kl, vl;
    int i, end = section_end(ini, sec);
    for (i = sec + 1; i < end; i++)
        if (is_key(ini->lines[i], &k, &kl, &v, &vl) && same(k, kl, skip_blanks(key)))
            return i;
    return -1;
}

/* ---------- filling the caller's buffer ---------- */

/* One string: cut to size - 1 characters; returns the characters copied. */
static unsigned put_string(char *buf, unsigned size, const char *s, size_t len)
{
    if (!buf || size == 0) return 0;
    if (len > size - 1) len = size - 1;
    memcpy(buf, s, len);
    buf[len] = 0;
    return (unsigned)len;
}

typedef struct {
    char *buf;
    unsigned size, pos;
    int full;
} list_t;

/* Adds one entry to a null-separated list that ends with a double null. When the
 * buffer is too small the list is cut, ended by two nulls, and counts size - 2. */
static void list_add(list_t *l, const char *s, size_t len)
{
    if (l->full || !l->buf) return;
    if (l->size < 2) { l->full = 1; return; }
    if (l->pos + len + 2 > l->size) {
        len = l->size - 2 - l->pos;
        memcpy(l->buf + l->pos, s, len);
        l->buf[l->size - 2] = 0;
        l->buf[l->size - 1] = 0;
        l->pos = l->size - 2;
        l->full = 1;
        return;
    }
    memcpy(l->buf + l->pos, s, len);
    l->pos += len;
    l->buf[l->pos++] = 0;
}

static unsigned list_end(list_t *l)
{
    if (!l->buf || l->size == 0) return 0;
    if (l->size < 2) { l->buf[0] = 0; return 0; }
    if (!l->full) l->buf[l->pos] = 0;
    if (l->pos == 0) l->buf[1] = 0;
    return l->pos;
}

/* ---------- kernel32 ---------- */

EXPORT unsigned GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                         char *buf, unsigned size, const char *file)
{
    ini_t ini;
    list_t l = { buf, size, 0, 0 };
    const char *name, *k, *v;
    size_t len, kl, vl;
    unsigned n;
    int i, sec, end;

    if (!file) { errno = 87; return 0; }
    ini_load(file, &ini);
    if (!app) {
        for (i = 0; i < ini.n; i++)
            if (is_section(ini.lines[i], &name, &len)) list_add(&l, name, len);
        ini_free(&ini);
        return list_end(&l);
    }
    sec = find_section(&ini, app);
    if (!key) {
        if (sec >= 0)
            for (i = sec + 1, end = section_end(&ini, sec); i < end; i++)
                if (is_key(ini.lines[i], &k, &kl, &v, &vl)) list_add(&l, k, kl);
        ini_free(&ini);
        return list_end(&l);
    }
    i = sec >= 0 ? find_key(&ini, sec, key) : -1;
    if (i >= 0) {
        is_key(ini.lines[i], &k, &kl, &v, &vl);
        n = put_string(buf, size, v, vl);
    } else {
        if (!def) def = "";
        n = put_string(buf, size, def, trim_len(def, strlen(def)));
    }
    ini_free(&ini);
    return n;
}

EXPORT unsigned GetPrivateProfileIntA(const char *app, const char *key, int def, const char *file)
{
    ini_t ini;
    const char *k, *v;
    size_t kl, vl;
    unsigned n = (unsigned)def;
    int sec, i;

    if (!app || !key || !file) return n;
    ini_load(file, &ini);
    sec = find_section(&ini, app);
    if (sec >= 0 && (i = find_key(&ini, sec, key)) >= 0) {
        is_key(ini.lines[i], &k, &kl, &v, &vl);
        n = (unsigned)strtol(v, NULL, 10);
    }
    ini_free(&ini);
    return n;
}

EXPORT unsigned GetPrivateProfileSectionNamesA(char *buf, unsigned size, const char *file)
{
    return GetPrivateProfileStringA(NULL, NULL, NULL, buf, size, file);
}

/* The section's "key=value" lines (comments left out), as a null-separated list. */
EXPORT unsigned GetPrivateProfileSectionA(const char *app, char *buf, unsigned size, const char *file)
{
    ini_t ini;
    list_t l = { buf, size, 0, 0 };
    const char *k, *v;
    size_t kl, vl;
    int i, sec, end;

    if (!app || !file) { errno = 87; return 0; }
    ini_load(file, &ini);
    sec = find_section(&ini, app);
    if (sec >= 0)
        for (i = sec + 1, end = section_end(&ini, sec); i < end; i++)
            if (is_key(ini.lines[i], &k, &kl, &v, &vl)) {
                const char *s = skip_blanks(ini.lines[i]);
                list_add(&l, s, trim_len(s, strlen(s)));
            }
    ini_free(&ini);
    return list_end(&l);
}

static char *join(const char *a, const char *sep, const char *b)
{
    char *s = malloc(strlen(a) + strlen(sep) + strlen(b) + 1);
    strcpy(s, a);
    strcat(s, sep);
    strcat(s, b);
    return s;
}

/* Adds the section's header at the end of the file; returns the header's index. */
static int add_section(ini_t *ini, const char *app)
{
    char *header = malloc(strlen(app) + 3);
    sprintf(header, "[%s]", app);
    ini_insert(ini, ini->n, header);
    return ini->n - 1;
}

/* Where a new line of the section goes: after its last line that is not blank. */
static int insert_point(ini_t *ini, int sec)
{
    int end = section_end(ini, sec);
    while (end > sec + 1 && *skip_blanks(ini->lines[end - 1]) == 0) end--;
    return end;
}

/* key NULL deletes the section, value NULL deletes the key; otherwise the key is set,
 * and the section and the file are made where missing. */
EXPORT int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    ini_t ini;
    int sec, i, ok = 1, changed = 0;

    if (!app && !key && !value) return 1;   /* "flush the cache": nothing is cached */
    if (!app || !file) { errno = 87; return 0; }
    ini_load(file, &ini);
    sec = find_section(&ini, app);
    if (!key) {
        if (sec >= 0) { ini_delete(&ini, sec, section_end(&ini, sec)); changed = 1; }
    } else if (!value) {
        if (sec >= 0 && (i = find_key(&ini, sec, key)) >= 0) { ini_delete(&ini, i, i + 1); changed = 1; }
    } else {
        if (sec < 0) sec = add_section(&ini, app);
        if ((i = find_key(&ini, sec, key)) >= 0) {
            free(ini.lines[i]);
            ini.lines[i] = join(key, "=", value);
        } else {
            ini_insert(&ini, insert_point(&ini, sec), join(key, "=", value));
        }
        changed = 1;
    }
    if (changed) ok = ini_save(file, &ini);
    ini_free(&ini);
    return ok;
}

/* Replaces all the lines of the section with the entries of data ("key=value",
 * each ended by a null, the list by a double null); data NULL deletes the section. */
EXPORT int WritePrivateProfileSectionA(const char *app, const char *data, const char *file)
{
    ini_t ini;
    int sec, at, ok;
    const char *p;

    if (!app || !file) { errno = 87; return 0; }
    ini_load(file, &ini);
    sec = find_section(&ini, app);
    if (!data) {
        if (sec < 0) { ini_free(&ini); return 1; }
        ini_delete(&ini, sec, section_end(&ini, sec));
    } else {
        if (sec < 0) sec = add_section(&ini, app);
        ini_delete(&ini, sec + 1, insert_point(&ini, sec));
        at = sec + 1;
        for (p = data; *p; p += strlen(p) + 1)
            ini_insert(&ini, at++, strdup(p));
    }
    ok = ini_save(file, &ini);
    ini_free(&ini);
    return ok;
}

/* The same functions under the names without the "A" (Declare Auto, or no Alias). */
EXPORT unsigned GetPrivateProfileString(const char *, const char *, const char *, char *, unsigned, const char *)
    __attribute__((alias("GetPrivateProfileStringA")));
EXPORT unsigned GetPrivateProfileInt(const char *, const char *, int, const char *)
    __attribute__((alias("GetPrivateProfileIntA")));
EXPORT unsigned GetPrivateProfileSectionNames(char *, unsigned, const char *)
    __attribute__((alias("GetPrivateProfileSectionNamesA")));
EXPORT unsigned GetPrivateProfileSection(const char *, char *, unsigned, const char *)
    __attribute__((alias("GetPrivateProfileSectionA")));
EXPORT int WritePrivateProfileString(const char *, const char *, const char *, const char *)
    __attribute__((alias("WritePrivateProfileStringA")));
EXPORT int WritePrivateProfileSection(const char *, const char *, const char *)
    __attribute__((alias("WritePrivateProfileSectionA")));

/* ---------- kernel32: the time zone and a file's data ---------- */

typedef struct {
    uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

typedef struct {
    int32_t Bias;
    uint16_t StandardName[32];
    SYSTEMTIME StandardDate;
    int32_t StandardBias;
    uint16_t DaylightName[32];
    SYSTEMTIME DaylightDate;
    int32_t DaylightBias;
} TIME_ZONE_INFORMATION;

typedef struct {
    uint32_t dwLowDateTime, dwHighDateTime;
} FILETIME;

typedef struct {
    uint32_t dwFileAttributes;
    FILETIME ftCreationTime, ftLastAccessTime, ftLastWriteTime;
    uint32_t nFileSizeHigh, nFileSizeLow, dwReserved0, dwReserved1;
    char cFileName[260];
    char cAlternateFileName[14];
} WIN32_FIND_DATAA;

#define TICKS_TO_1970 116444736000000000LL /* 100 ns from 1601 to 1970 */

static void wide_name(uint16_t *dst, const char *src)
{
    int i;
    for (i = 0; i < 31 && src && src[i]; i++) dst[i] = (unsigned char)src[i];
    dst[i] = 0;
}

/* The change of DST state at t (the first second of the new state), as a yearly rule */
static void change_rule(time_t t, long old_off, SYSTEMTIME *st)
{
    static const int days[] = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31};
    struct tm w;
    time_t wall = t + old_off;
    int mdays;
    gmtime_r(&wall, &w);
    mdays = days[w.tm_mon] + (w.tm_mon == 1 && (w.tm_year % 4 == 0 && (w.tm_year % 100 != 0 || w.tm_year % 400 == 100)));
    st->wYear = 0;
    st->wMonth = w.tm_mon + 1;
    st->wDayOfWeek = w.tm_wday;
    st->wDay = w.tm_mday + 7 > mdays ? 5 : (w.tm_mday - 1) / 7 + 1;
    st->wHour = w.tm_hour;
    st->wMinute = w.tm_min;
    st->wSecond = w.tm_sec;
    st->wMilliseconds = 0;
}

/* 0: no daylight time, 1: standard time now, 2: daylight time now */
EXPORT int GetTimeZoneInformation(TIME_ZONE_INFORMATION *tzi)
{
    time_t now = time(NULL), t, end, lo, hi;
    struct tm tm, prev;
    long std_off, dst_off = 0;
    int has_dst = 0;

    tzset();
    memset(tzi, 0, sizeof *tzi);
    localtime_r(&now, &tm);
    tm.tm_mon = 0; tm.tm_mday = 1; tm.tm_hour = tm.tm_min = tm.tm_sec = 0; tm.tm_isdst = -1;
    t = mktime(&tm);
    tm.tm_year++; tm.tm_isdst = -1;
    end = mktime(&tm);
    localtime_r(&t, &prev);
    std_off = prev.tm_gmtoff;
    for (t += 3600; t <= end; t += 3600) {
        localtime_r(&t, &tm);
        if (tm.tm_isdst > 0) dst_off = tm.tm_gmtoff; else std_off = tm.tm_gmtoff;
        if ((tm.tm_isdst > 0) != (prev.tm_isdst > 0)) {
            struct tm mid;
            for (lo = t - 3600, hi = t; hi - lo > 1;) {
                time_t m = lo + (hi - lo) / 2;
                localtime_r(&m, &mid);
                if ((mid.tm_isdst > 0) == (prev.tm_isdst > 0)) lo = m; else hi = m;
            }
            change_rule(hi, prev.tm_gmtoff, tm.tm_isdst > 0 ? &tzi->DaylightDate : &tzi->StandardDate);
            has_dst = 1;
        }
        prev = tm;
    }
    tzi->Bias = -std_off / 60;
    wide_name(tzi->StandardName, tzname[0]);
    wide_name(tzi->DaylightName, tzname[1]);
    if (!has_dst) return 0;
    tzi->DaylightBias = -(dst_off - std_off) / 60;
    localtime_r(&now, &tm);
    return tm.tm_isdst > 0 ? 2 : 1;
}

static void to_filetime(time_t t, FILETIME *ft)
{
    int64_t v = (int64_t)t * 10000000LL + TICKS_TO_1970;
    ft->dwLowDateTime = (uint32_t)v;
    ft->dwHighDateTime = (uint32_t)(v >> 32);
}

static time_t from_filetime(const FILETIME *ft)
{
    int64_t v = ((int64_t)ft->dwHighDateTime << 32) | ft->dwLowDateTime;
    return (time_t)((v - TICKS_TO_1970) / 10000000LL);
}

/* The file at that path (a handle that FindClose takes), or -1 */
EXPORT int FindFirstFileA(const char *name, WIN32_FIND_DATAA *fd)
{
    struct stat st;
    char *p = fix_path(name), *base;
    int found = stat(p, &st) == 0;
    if (found) {
        memset(fd, 0, sizeof *fd);
        fd->dwFileAttributes = S_ISDIR(st.st_mode) ? 0x10 : 0x80;
        to_filetime(st.st_ctime, &fd->ftCreationTime);
        to_filetime(st.st_atime, &fd->ftLastAccessTime);
        to_filetime(st.st_mtime, &fd->ftLastWriteTime);
        fd->nFileSizeHigh = (uint32_t)((uint64_t)st.st_size >> 32);
        fd->nFileSizeLow = (uint32_t)st.st_size;
        base = strrchr(p, '/');
        strncpy(fd->cFileName, base ? base + 1 : p, sizeof fd->cFileName - 1);
    } else {
        set_error(errno);
    }
    free(p);
    return found ? 1 : -1;
}

EXPORT int FindClose(int handle) { return handle == 1; }
/* kernel32's RtlMoveMemory (082's CBinaryData copies a value's bytes with it) */
EXPORT void *RtlMoveMemory(void *dst, const void *src, size_t len) { return memmove(dst, src, len); }

EXPORT int FileTimeToLocalFileTime(const FILETIME *utc, FILETIME *local)
{
    int64_t v = ((int64_t)utc->dwHighDateTime << 32) | utc->dwLowDateTime;
    time_t t = from_filetime(utc);
    struct tm tm;
    localtime_r(&t, &tm);
    v += (int64_t)tm.tm_gmtoff * 10000000LL;
    local->dwLowDateTime = (uint32_t)v;
    local->dwHighDateTime = (uint32_t)(v >> 32);
    return 1;
}

EXPORT int FileTimeToSystemTime(const FILETIME *ft, SYSTEMTIME *st)
{
    time_t t = from_filetime(ft);
    struct tm tm;
    gmtime_r(&t, &tm);
    st->wYear = tm.tm_year + 1900;
    st->wMonth = tm.tm_mon + 1;
    st->wDayOfWeek = tm.tm_wday;
    st->wDay = tm.tm_mday;
    st->wHour = tm.tm_hour;
    st->wMinute = tm.tm_min;
    st->wSecond = tm.tm_sec;
    st->wMilliseconds = 0;
    return 1;
}

/* ---------- user32: no windows to work on here; each returns 0 ---------- */

EXPORT int GetWindowRect(int hwnd, void *rect) { return 0; }
EXPORT int GetClientRect(int hwnd, void *rect) { return 0; }
EXPORT int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { return 0; }
EXPORT int SetParent(int child, int parent) { return 0; }
EXPORT int GetParent(int hwnd) { return 0; }
EXPORT int SetWindowLongA(int hwnd, int index, int value) { return 0; }
EXPORT int GetWindowLongA(int hwnd, int index) { return 0; }
EXPORT int EnableWindow(int hwnd, int enable) { return 0; }
EXPORT int IsWindowVisible(int hwnd) { return 0; }
EXPORT int GetDesktopWindow(void) { return 0; }
EXPORT int SendMessageA(int hwnd, int msg, int wparam, void *lparam) { return 0; }
EXPORT int PostMessageA(int hwnd, int msg, int wparam, int lparam) { return 0; }
EXPORT int FlashWindow(int hwnd, int invert) { return 0; }
