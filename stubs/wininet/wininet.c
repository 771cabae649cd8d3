/*
 * Stand-in for wininet.dll (the FTP calls) and the few kernel32 calls that FoldCheckEvt's clsFtp
 * makes, for Mono on Linux; FoldCheckEvt.exe.config maps both DLL names to this library. The FTP
 * work is handed on to libcurl. Handles are small numbers, as clsFtp keeps them in Integers.
 * Errors are left in errno, which Mono hands on as Marshal.GetLastWin32Error (clsFtp's
 * Err.LastDllError): ERROR_NO_MORE_FILES at the end of a listing, ERROR_INTERNET_EXTENDED_ERROR
 * with the server's last reply for InternetGetLastResponseInfoA.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <curl/curl.h>
#include <errno.h>
#include <fnmatch.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define ERROR_NO_MORE_FILES 18
#define ERROR_INVALID_HANDLE 6
#define ERROR_INTERNET_EXTENDED_ERROR 12003
#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define FILE_ATTRIBUTE_NORMAL 0x80
#define FTP_TRANSFER_TYPE_ASCII 0x1
#define INTERNET_FLAG_PASSIVE 0x08000000
#define FORMAT_MESSAGE_MAX_WIDTH_MASK 0xFF
#define MAX_HANDLES 64
#define EPOCH_DIFF 11644473600LL /* seconds from 1601-01-01 to 1970-01-01 */

typedef struct { uint32_t low, high; } FILETIME;
typedef struct { uint16_t year, month, dayOfWeek, day, hour, minute, second, milliseconds; } SYSTEMTIME;
typedef struct {
    uint32_t attributes;
    FILETIME creation, access, write;
    uint32_t sizeHigh, sizeLow, reserved0, reserved1;
    char name[260];
    char alternate[14];
} WIN32_FIND_DATAA;

enum kind { FREE, SESSION, CONNECTION, FIND };
typedef struct {
    enum kind kind;
    CURL *curl;                              /* CONNECTION */
    char host[256], user[256], pass[256];
    long port;
    int passive;
    char cwd[1024];
    WIN32_FIND_DATAA *entries;               /* FIND */
    int count, next;
} handle;

static handle handles[MAX_HANDLES];
static char last_response[2048];

static int new_handle(enum kind kind) {
    for (int i = 1; i < MAX_HANDLES; i++)
        if (handles[i].kind == FREE) {
            memset(&handles[i], 0, sizeof handles[i]);
            handles[i].kind = kind;
            return i;
        }
    errno = ERROR_INVALID_HANDLE;
    return 0;
}

static handle *get(int h, enum kind kind) {
    if (h > 0 && h < MAX_HANDLES && handles[h].kind == kind) return &handles[h];
    errno = ERROR_INVALID_HANDLE;
    return NULL;
}

static void copy(char *to, size_t size, const char *from) {
    snprintf(to, size, "%s", from ? from : "");
}

/* Keeps the server's last reply line for InternetGetLastResponseInfoA. */
static int on_debug(CURL *c, curl_infotype type, char *data, size_t size, void *user) {
    (void)c; (void)user;
    if (type == CURLINFO_HEADER_IN) {
        size_t n = size < sizeof last_response - 1 ? size : sizeof last_response - 1;
        memcpy(last_response, data, n);
        while (n > 0 && (last_response[n - 1] == '\n' || last_response[n - 1] == '\r')) n--;
        last_response[n] = 0;
    }
    return 0;
}

/* An absolute path from the connection's current directory. */
static void resolve(handle *h, const char *arg, char *out, size_t size) {
    if (arg[0] == '/') copy(out, size, arg);
    else snprintf(out, size, "%s%s%s", h->cwd, h->cwd[strlen(h->cwd) - 1] == '/' ? "" : "/", arg);
}

/* The URL of an absolute path; "%2F" keeps it from the root rather than the login directory. */
static const char *url_for(handle *h, const char *path) {
    static char url[4096];
    int n = snprintf(url, sizeof url, "ftp://%s:%ld/%%2F", h->host, h->port);
    for (const char *p = path[0] == '/' ? path + 1 : path; *p && n < (int)sizeof url - 4; p++) {
        if (*p == '/' || isalnum((unsigned char)*p) || strchr("-._~", *p)) url[n++] = *p;
        else n += snprintf(url + n, sizeof url - n, "%%%02X", (unsigned char)*p);
    }
    url[n] = 0;
    return url;
}

/* Runs one request on the connection; on failure sets ERROR_INTERNET_EXTENDED_ERROR. */
static int perform(handle *h, const char *url, const char *request, int nobody,
                   curl_write_callback writer, void *data, int ascii) {
    CURL *c = h->curl;
    curl_easy_reset(c);
    curl_easy_setopt(c, CURLOPT_URL, url);
    if (h->user[0]) {
        curl_easy_setopt(c, CURLOPT_USERNAME, h->user);
        curl_easy_setopt(c, CURLOPT_PASSWORD, h->pass);
    }
    if (!h->passive) curl_easy_setopt(c, CURLOPT_FTPPORT, "-");
    curl_easy_setopt(c, CURLOPT_VERBOSE, 1L);
    curl_easy_setopt(c, CURLOPT_DEBUGFUNCTION, on_debug);
    if (request) curl_easy_setopt(c, CURLOPT_CUSTOMREQUEST, request);
    if (nobody) curl_easy_setopt(c, CURLOPT_NOBODY, 1L);
    if (writer) {
        curl_easy_setopt(c, CURLOPT_WRITEFUNCTION, writer);
        curl_easy_setopt(c, CURLOPT_WRITEDATA, data);
    }
    if (ascii) curl_easy_setopt(c, CURLOPT_TRANSFERTEXT, 1L);
    last_response[0] = 0;
    CURLcode rc = curl_easy_perform(c);
    if (rc != CURLE_OK) {
        if (last_response[0] < '4') copy(last_response, sizeof last_response, curl_easy_strerror(rc));
        errno = ERROR_INTERNET_EXTENDED_ERROR;
        return 0;
    }
    return 1;
}

int InternetOpenA(const char *agent, int access, const char *proxy, const char *bypass, int flags) {
    (void)agent; (void)access; (void)proxy; (void)bypass; (void)flags;
    curl_global_init(CURL_GLOBAL_DEFAULT);
    return new_handle(SESSION);
}

/* Connects and logs in, as WinINet does for FTP; the current directory is the login directory. */
int InternetConnectA(int session, const char *server, int port, const char *user, const char *password,
                     int service, int flags, int context) {
    (void)service; (void)context;
    if (!get(session, SESSION)) return 0;
    int id = new_handle(CONNECTION);
    if (!id) return 0;
    handle *h = &handles[id];
    copy(h->host, sizeof h->host, server);
    copy(h->user, sizeof h->user, user);
    copy(h->pass, sizeof h->pass, password);
    h->port = port ? port : 21;
    h->passive = (flags & INTERNET_FLAG_PASSIVE) != 0;
    h->curl = curl_easy_init();
    char url[600];
    snprintf(url, sizeof url, "ftp://%s:%ld/", h->host, h->port);
    char *entry = NULL;
    if (!perform(h, url, NULL, 1, NULL, NULL, 0)) {
        curl_easy_cleanup(h->curl);
        h->kind = FREE;
        errno = ERROR_INTERNET_EXTENDED_ERROR;
        return 0;
    }
    curl_easy_getinfo(h->curl, CURLINFO_FTP_ENTRY_PATH, &entry);
    copy(h->cwd, sizeof h->cwd, entry && entry[0] ? entry : "/");
    return id;
}

int InternetCloseHandle(int id) {
    handle *h = id > 0 && id < MAX_HANDLES && handles[id].kind != FREE ? &handles[id] : NULL;
    if (!h) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (h->curl) curl_easy_cleanup(h->curl);
    free(h->entries);
    h->kind = FREE;
    return 1;
}

int InternetGetLastResponseInfoA(int *error, char *buffer, int *length) {
    int needed = (int)strlen(last_response);
    *error = 0;
    if (!buffer || *length < needed) { *length = needed; return 0; }
    memcpy(buffer, last_response, needed + 1);
    *length = needed;
    return 1;
}

int FtpSetCurrentDirectoryA(int id, const char *directory) {
    handle *h = get(id, CONNECTION);
    if (!h) return 0;
    char path[1024], url[1100];
    resolve(h, directory, path, sizeof path);
    snprintf(url, sizeof url, "%s%s", url_for(h, path), path[strlen(path) - 1] == '/' ? "" : "/");
    if (!perform(h, url, NULL, 1, NULL, NULL, 0)) return 0;
    size_t n = strlen(path);
    while (n > 1 && path[n - 1] == '/') path[--n] = 0;
    copy(h->cwd, sizeof h->cwd, path);
    return 1;
}

int FtpGetCurrentDirectoryA(int id, char *buffer, int *length) {
    handle *h = get(id, CONNECTION);
    if (!h) return 0;
    copy(buffer, *length, h->cwd);
    *length = (int)strlen(buffer);
    return 1;
}

typedef struct { char *data; size_t size; } text;

static size_t collect(char *data, size_t size, size_t count, void *user) {
    text *t = user;
    char *grown = realloc(t->data, t->size + size * count + 1);
    if (!grown) return 0;
    t->data = grown;
    memcpy(t->data + t->size, data, size * count);
    t->size += size * count;
    t->data[t->size] = 0;
    return size * count;
}

static FILETIME to_filetime(time_t t) {
    uint64_t v = ((uint64_t)t + EPOCH_DIFF) * 10000000ULL;
    FILETIME f = { (uint32_t)v, (uint32_t)(v >> 32) };
    return f;
}

/* Lists the current directory with MLSD: names matching pattern, with type, size and time. */
int FtpFindFirstFileA(int id, const char *pattern, WIN32_FIND_DATAA *data, int flags, int context) {
    (void)flags; (void)context;
    handle *h = get(id, CONNECTION);
    if (!h) return 0;
    char url[1100];
    snprintf(url, sizeof url, "%s/", url_for(h, h->cwd));
    text list = { NULL, 0 };
    if (!perform(h, url, "MLSD", 0, collect, &list, 0)) { free(list.data); return 0; }
    int find = new_handle(FIND);
    if (!find) { free(list.data); return 0; }
    handle *f = &handles[find];
    const char *mask = !pattern || !strcmp(pattern, "*.*") ? "*" : pattern;
    for (char *line = list.data ? strtok(list.data, "\r\n") : NULL; line; line = strtok(NULL, "\r\n")) {
        char *name = strstr(line, "; ");
        if (!name) continue;
        *name = 0;
        name += 2;
        WIN32_FIND_DATAA e;
        memset(&e, 0, sizeof e);
        e.attributes = FILE_ATTRIBUTE_NORMAL;
        int skip = 0;
        for (char *save, *fact = strtok_r(line, ";", &save); fact; fact = strtok_r(NULL, ";", &save)) {
            if (!strncasecmp(fact, "type=", 5)) {
                if (!strcasecmp(fact + 5, "cdir") || !strcasecmp(fact + 5, "pdir")) skip = 1;
                else if (!strcasecmp(fact + 5, "dir")) e.attributes = FILE_ATTRIBUTE_DIRECTORY;
            } else if (!strncasecmp(fact, "size=", 5)) {
                uint64_t size = strtoull(fact + 5, NULL, 10);
                e.sizeLow = (uint32_t)size;
                e.sizeHigh = (uint32_t)(size >> 32);
            } else if (!strncasecmp(fact, "modify=", 7)) {
                struct tm tm;
                memset(&tm, 0, sizeof tm);
                if (sscanf(fact + 7, "%4d%2d%2d%2d%2d%2d", &tm.tm_year, &tm.tm_mon, &tm.tm_mday,
                           &tm.tm_hour, &tm.tm_min, &tm.tm_sec) == 6) {
                    tm.tm_year -= 1900;
                    tm.tm_mon -= 1;
                    e.write = e.creation = e.access = to_filetime(timegm(&tm));
                }
            }
        }
        if (skip || fnmatch(mask, name, 0) != 0) continue;
        copy(e.name, sizeof e.name, name);
        WIN32_FIND_DATAA *grown = realloc(f->entries, (f->count + 1) * sizeof e);
        if (!grown) break;
        f->entries = grown;
        f->entries[f->count++] = e;
    }
    free(list.data);
    if (f->count == 0) {
        InternetCloseHandle(find);
        errno = ERROR_NO_MORE_FILES;
        return 0;
    }
    *data = f->entries[0];
    f->next = 1;
    return find;
}

int InternetFindNextFileA(int id, WIN32_FIND_DATAA *data) {
    handle *f = get(id, FIND);
    if (!f) return 0;
    if (f->next >= f->count) { errno = ERROR_NO_MORE_FILES; return 0; }
    *data = f->entries[f->next++];
    return 1;
}

static size_t to_file(char *data, size_t size, size_t count, void *user) {
    return fwrite(data, size, count, user) * size;
}

/* Downloads a file; the local path may use "\" as Windows paths do. */
int FtpGetFileA(int id, const char *remote, const char *local, int failIfExists, int attributes, int flags, int context) {
    (void)attributes; (void)context;
    handle *h = get(id, CONNECTION);
    if (!h) return 0;
    char path[1024], target[1024];
    resolve(h, remote, path, sizeof path);
    copy(target, sizeof target, local);
    for (char *p = target; *p; p++) if (*p == '\\') *p = '/';
    FILE *test = failIfExists ? fopen(target, "rb") : NULL;
    if (test) { fclose(test); errno = 80; return 0; } /* ERROR_FILE_EXISTS */
    FILE *out = fopen(target, "wb");
    if (!out) return 0;
    int ok = perform(h, url_for(h, path), NULL, 0, to_file, out, (flags & 3) == FTP_TRANSFER_TYPE_ASCII);
    fclose(out);
    if (!ok) remove(target);
    else errno = 0;
    return ok;
}

int FileTimeToSystemTime(const FILETIME *ft, SYSTEMTIME *st) {
    uint64_t v = ((uint64_t)ft->high << 32) | ft->low;
    time_t t = (time_t)(v / 10000000ULL - EPOCH_DIFF);
    struct tm tm;
    if (!gmtime_r(&t, &tm)) return 0;
    st->year = tm.tm_year + 1900;
    st->month = tm.tm_mon + 1;
    st->dayOfWeek = tm.tm_wday;
    st->day = tm.tm_mday;
    st->hour = tm.tm_hour;
    st->minute = tm.tm_min;
    st->second = tm.tm_sec;
    st->milliseconds = (v / 10000ULL) % 1000;
    return 1;
}

/* The messages come from this library itself, so "loading" a DLL for them always succeeds. */
int LoadLibraryExA(const char *name, int file, int flags) {
    (void)name; (void)file; (void)flags;
    return 1;
}

int FreeLibrary(int module) {
    (void)module;
    return 1;
}

int FormatMessageA(int flags, int source, int id, int language, char *buffer, int size, int arguments) {
    (void)flags; (void)source; (void)language; (void)arguments;
    const char *text = id == ERROR_NO_MORE_FILES ? "There are no more files."
                     : id == ERROR_INTERNET_EXTENDED_ERROR ? "An extended error was returned from the server."
                     : id == ERROR_INVALID_HANDLE ? "The handle is invalid." : NULL;
    if (!text || size <= 0) return 0;
    copy(buffer, size, text);
    return (int)strlen(buffer);
}
