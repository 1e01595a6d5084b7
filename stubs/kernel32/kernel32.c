/* Stand-in for the Windows ini-file API of kernel32 (not Windows' code), for programs that run under Mono on Linux.
 * Common.VB.Classes.IniFileHelper declares these five functions in "kernel32"; Mono loads them from libkernel32.so in
 * the program's folder: GetPrivateProfileStringA, GetPrivateProfileSectionA, GetPrivateProfileSectionNamesA,
 * WritePrivateProfileStringA, WritePrivateProfileSectionA. Windows rules kept: sections and keys are found without
 * regard to case, a missing file/section/key gives the default, values lose surrounding blanks and quotes, lists are
 * NUL-separated with an extra NUL at the end, a too small buffer gives size-1 (lists size-2), writing creates the file,
 * the section and the key, a NULL key deletes the section and a NULL value the key. Paths come as Windows paths:
 * backslashes become slashes (no drive letters here). Strings are what Mono hands over (UTF-8 for "Ansi"); lengths
 * are returned in characters, as the caller counts them. Mono itself passes a string only up to its first NUL (so
 * WritePrivateProfileSectionA gets the first entry only) and throws after the call where an argument is Nothing.
 * GetVersionExA (OSVersionHelper of the setup 086) answers the version of the running kernel (uname), on the NT
 * platform id that every Windows the programs support reports.
 * GetCPInfoExW: once a program registers System.Text.Encoding.CodePages (069), .NET asks kernel32 for the ANSI code
 * page; as this library stands in for kernel32 beside the programs, it answers that there is none (FALSE), as the
 * provider expects where Windows' code page tables are missing.
 * Build (build.sh): gcc -shared -fPIC -O2 -o bin/libkernel32.so kernel32.c */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/utsname.h>

typedef struct { char **line; int count; } Ini;

static char *path_of(const char *file) {
    char *p = strdup(file ? file : ""), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s) {
    char *e;
    while (*s == ' ' || *s == '\t') s++;
    e = s + strlen(s);
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r' || e[-1] == '\n')) e--;
    *e = 0;
    return s;
}

static void add_line(Ini *ini, int at, const char *text) {
    ini->line = realloc(ini->line, sizeof(char *) * (ini->count + 1));
    memmove(ini->line + at + 1, ini->line + at, sizeof(char *) * (ini->count - at));
    ini->line[at] = strdup(text);
    ini->count++;
}

static void remove_lines(Ini *ini, int from, int to) {
    int i;
    for (i = from; i < to; i++) free(ini->line[i]);
    memmove(ini->line + from, ini->line + to, sizeof(char *) * (ini->count - to));
    ini->count -= to - from;
}

/* 1 if the file was read, 0 if it is missing (then ini is empty) */
static int load(Ini *ini, const char *file) {
    char *path = path_of(file), buf[4096];
    FILE *f = fopen(path, "rb");
    ini->line = NULL; ini->count = 0;
    free(path);
    if (!f) return 0;
    while (fgets(buf, sizeof buf, f)) {
        char *e = buf + strlen(buf);
        while (e > buf && (e[-1] == '\r' || e[-1] == '\n')) *--e = 0;
        add_line(ini, ini->count, buf);
    }
    fclose(f);
    return 1;
}

static int save(Ini *ini, const char *file) {
    char *path = path_of(file);
    FILE *f = fopen(path, "wb");
    int i, ok = f != NULL;
    free(path);
    for (i = 0; ok && i < ini->count; i++) fprintf(f, "%s\r\n", ini->line[i]);
    if (f && fclose(f) != 0) ok = 0;
    return ok;
}

static void release(Ini *ini) { remove_lines(ini, 0, ini->count); free(ini->line); }

/* section name of a "[name]" line (into out), else 0 */
static int section_name(const char *line, char *out, size_t size) {
    char tmp[4096], *s, *e;
    snprintf(tmp, sizeof tmp, "%s", line);
    s = trim(tmp);
    if (*s != '[') return 0;
    e = strchr(++s, ']');
    if (e) *e = 0;
    snprintf(out, size, "%s", trim(s));
    return 1;
}

/* next character of a UTF-8 string, folded to lower case (ASCII and Latin-1 letters, as Windows compares them) */
static unsigned fold(const unsigned char **p) {
    unsigned c = *(*p)++;
    if (c >= 0xC0 && c < 0xE0 && (**p & 0xC0) == 0x80) c = ((c & 0x1F) << 6) | (*(*p)++ & 0x3F);
    if ((c >= 'A' && c <= 'Z') || (c >= 0xC0 && c <= 0xDE && c != 0xD7)) c += 0x20;
    return c;
}

static int same_name(const char *a, const char *b) {
    const unsigned char *p = (const unsigned char *)a, *q = (const unsigned char *)b;
    unsigned c;
    do { c = fold(&p); if (c != fold(&q)) return 0; } while (c);
    return 1;
}

/* index of the line "[name]", or -1; *end = index of the next section's line (or count) */
static int find_section(Ini *ini, const char *name, int *end) {
    char n[4096];
    int i, start = -1;
    for (i = 0; i < ini->count; i++) {
        if (!section_name(ini->line[i], n, sizeof n)) continue;
        if (start >= 0) break;
        if (same_name(n, name)) start = i;
    }
    *end = i;
    return start;
}

/* splits an entry line into key and value (value NULL without '='); 0 for blank lines and ';' comments */
static int entry(const char *line, char *buf, size_t size, char **key, char **value) {
    char *eq;
    snprintf(buf, size, "%s", line);
    *key = trim(buf);
    if (**key == 0 || **key == ';') return 0;
    eq = strchr(*key, '=');
    *value = NULL;
    if (eq) { *eq = 0; *value = trim(eq + 1); trim(*key); }
    return 1;
}

static int find_key(Ini *ini, int start, int end, const char *name) {
    char buf[4096], *k, *v;
    int i;
    for (i = start + 1; i < end; i++)
        if (entry(ini->line[i], buf, sizeof buf, &k, &v) && same_name(k, name)) return i;
    return -1;
}

static int chars(const char *s, size_t bytes) {
    int n = 0;
    size_t i;
    for (i = 0; i < bytes; i++) if (((unsigned char)s[i] & 0xC0) != 0x80) n++;
    return n;
}

/* copies at most max bytes of s without cutting a character; returns the bytes copied */
static size_t copy_cut(char *dst, const char *s, size_t max) {
    size_t n = strlen(s);
    if (n > max) { n = max; while (n > 0 && ((unsigned char)s[n] & 0xC0) == 0x80) n--; }
    memcpy(dst, s, n);
    return n;
}

/* Mono hands "Ansi" strings over as UTF-8 and afterwards reads each one back, as many bytes as it had characters;
 * a character cut there makes Mono throw, so that cut character becomes '?' (only Mono's copy of the argument). */
static void mono_fit(const char *arg, size_t bytes) {
    char *s = (char *)arg;
    size_t n, l;
    if (!s) return;
    n = chars(s, bytes);
    for (l = n; l > 0 && ((unsigned char)s[l] & 0xC0) == 0x80; l--) {}
    for (; l < n; l++) s[l] = '?';
}

static void fit(const char *a, const char *b, const char *c, const char *d) {
    const char *arg[4] = { a, b, c, d };
    int i;
    for (i = 0; i < 4; i++) if (arg[i]) mono_fit(arg[i], strlen(arg[i]));
}

/* list writer: NUL-separated strings and a final NUL; on overflow Windows returns size-2 */
typedef struct { char *buf; size_t size, used; int full; } List;

static void list_add(List *l, const char *s) {
    size_t room, n;
    if (l->full) return;
    room = l->size - l->used;
    if (strlen(s) + 2 > room) { l->full = 1; if (room < 2) return; }
    n = copy_cut(l->buf + l->used, s, room - 2);
    l->buf[l->used + n] = 0;
    l->used += n + 1;
}

static int list_end(List *l) {
    if (l->size == 1) { l->buf[0] = 0; return 0; }
    l->buf[l->used] = 0;
    if (l->used == 0) l->buf[1] = 0;
    return l->full ? (int)l->size - 2 : chars(l->buf, l->used);
}

static int section_names(const char *file, char *buf, int size) {
    List l = { buf, (size_t)size, 0, 0 };
    Ini ini;
    char n[4096];
    int i;
    load(&ini, file);
    for (i = 0; i < ini.count; i++) if (section_name(ini.line[i], n, sizeof n)) list_add(&l, n);
    release(&ini);
    return list_end(&l);
}

/* the entries of a section: "key=value" (with_values) or the keys that have a value */
static int section_entries(const char *app, const char *file, char *buf, int size, int with_values) {
    List l = { buf, (size_t)size, 0, 0 };
    Ini ini;
    char tmp[4096], out[8200], *k, *v;
    int i, end, start;
    load(&ini, file);
    start = find_section(&ini, app, &end);
    for (i = start + 1; start >= 0 && i < end; i++) {
        if (!entry(ini.line[i], tmp, sizeof tmp, &k, &v)) continue;
        if (!with_values && !v) continue;
        if (with_values && v) snprintf(out, sizeof out, "%s=%s", k, v); else snprintf(out, sizeof out, "%s", k);
        list_add(&l, out);
    }
    release(&ini);
    return list_end(&l);
}

static int get_section_names(char *buf, int size, const char *file) {
    if (!buf || size <= 0) return 0;
    return section_names(file, buf, size);
}

static int get_section(const char *app, char *buf, int size, const char *file) {
    if (!buf || size <= 0) return 0;
    return section_entries(app ? app : "", file, buf, size, 1);
}

static int get_string(const char *app, const char *key, const char *def, char *buf, int size, const char *file) {
    char tmp[4096], dflt[4096], *value, *k, *v;
    Ini ini;
    int start, end, at;
    size_t n, len;
    if (!buf || size <= 0) return 0;
    if (!app) return section_names(file, buf, size);
    if (!key) return section_entries(app, file, buf, size, 0);
    snprintf(dflt, sizeof dflt, "%s", def ? def : "");
    n = strlen(dflt);
    while (n > 0 && dflt[n - 1] == ' ') dflt[--n] = 0;
    value = dflt;
    load(&ini, file);
    start = find_section(&ini, app, &end);
    at = start >= 0 ? find_key(&ini, start, end, key) : -1;
    if (at >= 0 && entry(ini.line[at], tmp, sizeof tmp, &k, &v)) {
        value = v ? v : "";
        len = strlen(value);
        if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
            value[len - 1] = 0;
            value++;
        }
    }
    n = copy_cut(buf, value, (size_t)size - 1);
    buf[n] = 0;
    release(&ini);
    return strlen(value) > n ? size - 1 : chars(buf, n);
}

static int write_string(const char *app, const char *key, const char *str, const char *file) {
    Ini ini;
    char line[8200];
    int start, end, at, ok, last;
    if (!app) return 0;
    if (!load(&ini, file) && (!key || !str)) return 1;
    start = find_section(&ini, app, &end);
    if (!key) {
        if (start >= 0) remove_lines(&ini, start, end);
    } else if (!str) {
        at = start >= 0 ? find_key(&ini, start, end, key) : -1;
        if (at >= 0) remove_lines(&ini, at, at + 1);
    } else {
        if (start < 0) {
            snprintf(line, sizeof line, "[%s]", app);
            add_line(&ini, ini.count, line);
            start = ini.count - 1; end = ini.count;
        }
        snprintf(line, sizeof line, "%s=%s", key, str);
        at = find_key(&ini, start, end, key);
        if (at >= 0) { free(ini.line[at]); ini.line[at] = strdup(line); }
        else {
            /* after the last non-blank line of the section */
            for (last = end; last > start + 1 && ini.line[last - 1][strspn(ini.line[last - 1], " \t")] == 0; last--) {}
            add_line(&ini, last, line);
        }
    }
    ok = save(&ini, file);
    release(&ini);
    return ok;
}

/* entries: "key=value\0key=value\0\0"; they replace the whole section (NULL deletes it) */
static int write_section(const char *app, const char *entries, const char *file) {
    Ini ini;
    char line[4096];
    const char *e;
    int start, end, ok;
    if (!app) return 0;
    if (!load(&ini, file) && !entries) return 1;
    start = find_section(&ini, app, &end);
    if (start >= 0) remove_lines(&ini, start + 1, end);
    if (entries) {
        if (start < 0) {
            snprintf(line, sizeof line, "[%s]", app);
            add_line(&ini, ini.count, line);
            start = ini.count - 1;
        }
        for (e = entries, end = start + 1; *e; e += strlen(e) + 1) add_line(&ini, end++, e);
    } else if (start >= 0) {
        remove_lines(&ini, start, start + 1);
    }
    ok = save(&ini, file);
    release(&ini);
    return ok;
}

/* the exported functions: the work above, then Mono's copies of the arguments made fit to be read back */
int GetPrivateProfileSectionNamesA(char *buf, int size, const char *file) {
    int r = get_section_names(buf, size, file);
    fit(file, NULL, NULL, NULL);
    return r;
}

int GetPrivateProfileSectionA(const char *app, char *buf, int size, const char *file) {
    int r = get_section(app, buf, size, file);
    fit(app, file, NULL, NULL);
    return r;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, int size, const char *file) {
    int r = get_string(app, key, def, buf, size, file);
    fit(app, key, def, file);
    return r;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file) {
    int r = write_string(app, key, str, file);
    fit(app, key, str, file);
    return r;
}

int WritePrivateProfileSectionA(const char *app, const char *entries, const char *file) {
    int r = write_section(app, entries, file);
    const char *e = entries;
    while (e && *e) e += strlen(e) + 1;
    if (entries) mono_fit(entries, (size_t)(e - entries));
    fit(app, file, NULL, NULL);
    return r;
}

/* OSVERSIONINFOEXA: size, major, minor, build, platform id, service-pack text, service pack, suite, product type */
typedef struct { unsigned size, major, minor, build, platform; char csd[128]; unsigned short sp_major, sp_minor, suite;
                 unsigned char product, reserved; } OsVersionInfoEx;

int GetVersionExA(OsVersionInfoEx *info) {
    struct utsname u;
    if (!info || info->size < 148 || uname(&u) != 0) return 0;
    unsigned size = info->size;
    memset(info, 0, size);
    info->size = size;
    sscanf(u.release, "%u.%u.%u", &info->major, &info->minor, &info->build);
    info->platform = 2;
    info->product = 1;
    return 1;
}

int GetCPInfoExW(unsigned codePage, unsigned flags, void *info) {
    (void)codePage; (void)flags; (void)info;
    return 0;
}
