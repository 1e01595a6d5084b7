/* Stand-in for the Telekom phone-book library Tfd.dll (not its code), for 078 CalvarioTelefonbuchCD under Mono on Linux.
 * It searches a directory file instead of the phone-book CD: the file named by the environment variable TFD_PHONEBOOK,
 * UTF-8 text (what Mono hands over for "Ansi"), one entry a line, columns separated by ';', '#' starts a comment line:
 *   the 23 record fields in TBGetRecordField's order (0 Nachname, 1 Vorname, 2 Namenszusatz, 3 Beruf,
 *   4 Verbindungswort12, 5-8 Nachname2/Vorname2/Namenszusatz2/Beruf2, 9 Verbindungswort23, 10-13 the same for the
 *   third name, 14 WeitererText, 15 Strasse, 16 Hausnummer, 17 PLZ, 18 Ort, 19 Vorwahl, 20 Rufnummer, 21 Mail,
 *   22 Homepage), then X;Y (coordinates in metres), then any number of further Vorwahl;Rufnummer pairs (sub-records:
 *   a number beginning with FAX is a fax, a Vorwahl beginning with 01 a mobile, 0180/0800/0900 a service number).
 * Only the functions frmSuche calls. Texts match from their start without regard to case; numbers by their digits
 * (from the start; a reverse lookup, search type 32, the whole number). The area type (ulZipCodeType) can only be
 * 0 (PLZ): the file holds no regions. At most 75 hits. Handles are small numbers (the caller keeps them in an Integer).
 * TBInitEx's reference count is the number of phone books open. TBGetPhonebookVersionInfo gives no version (FALSE).
 * Build (build.sh): gcc -shared -fPIC -O2 -o bin/libTfd.so tfd.c -lm */
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define FIELDS 23
#define MAX_SUB 8
#define MAX_HITS 75
#define MAX_HANDLES 4096

typedef struct { char *field[FIELDS]; long x, y; int subs; char *sub[MAX_SUB][2]; } Entry;
typedef struct { Entry *entry; int count; char error[256]; } Book;
enum { FREE, BOOK, RESULT, RECORD, SUBRECORD };
typedef struct { int kind; Book *book; Entry *entry; int sub; int count; Entry *hit[MAX_HITS]; } Handle;

static Handle handles[MAX_HANDLES];
static int opened;

static int new_handle(int kind) {
    for (int i = 0; i < MAX_HANDLES; i++)
        if (handles[i].kind == FREE) { memset(&handles[i], 0, sizeof(Handle)); handles[i].kind = kind; return i + 1; }
    return 0;
}

static Handle *get(int h, int kind) {
    return h > 0 && h <= MAX_HANDLES && handles[h - 1].kind == kind ? &handles[h - 1] : NULL;
}

static void copy(char *to, int size, const char *from) {
    if (to && size > 0) snprintf(to, size, "%s", from ? from : "");
}

static Book *load(const char *path, char *error, int size) {
    FILE *file = path && *path ? fopen(path, "r") : NULL;
    char line[4096];
    if (!file) { snprintf(error, size, "Telefonbuch nicht gefunden (TFD_PHONEBOOK): %s", path ? path : ""); return NULL; }
    Book *book = calloc(1, sizeof(Book));
    while (fgets(line, sizeof line, file)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!*line || *line == '#') continue;
        book->entry = realloc(book->entry, (book->count + 1) * sizeof(Entry));
        Entry *e = memset(&book->entry[book->count++], 0, sizeof(Entry));
        char *rest = strdup(line), *column;
        for (int i = 0; i < FIELDS; i++) e->field[i] = "";
        for (int i = 0; (column = strsep(&rest, ";")); i++) {
            int s = (i - FIELDS - 2) / 2;
            if (i < FIELDS) e->field[i] = column;
            else if (i == FIELDS) e->x = atol(column);
            else if (i == FIELDS + 1) e->y = atol(column);
            else if (s < MAX_SUB) { e->sub[s][(i - FIELDS) % 2] = column; if (!e->sub[s][1]) e->sub[s][1] = ""; e->subs = s + 1; }
        }
    }
    fclose(file);
    return book;
}

static int starts(const char *value, const char *wanted) {
    return !wanted || strncasecmp(value, wanted, strlen(wanted)) == 0;
}

static void digits(char *to, const char *a, const char *b) {
    for (const char *p = a; p && *p; p++) if (*p >= '0' && *p <= '9') *to++ = *p;
    for (const char *p = b; p && *p; p++) if (*p >= '0' && *p <= '9') *to++ = *p;
    *to = 0;
}

/* 0 telephone, 1 fax, 2 mobile, 3 service */
static int number_kind(const char *vorwahl, const char *nummer) {
    if (strncasecmp(nummer, "FAX", 3) == 0) return 1;
    if (strncmp(vorwahl, "01", 2) == 0 && strncmp(vorwahl, "0180", 4) != 0) return 2;
    if (!strncmp(vorwahl, "0180", 4) || !strncmp(vorwahl, "0800", 4) || !strncmp(vorwahl, "0900", 4)) return 3;
    return 0;
}

static int number_fits(const char *vorwahl, const char *nummer, const char *wanted, int type, int whole) {
    char have[512], local[512], want[512];
    int kind = number_kind(vorwahl, nummer);
    digits(have, vorwahl, nummer);
    digits(local, NULL, nummer);
    digits(want, wanted, NULL);
    if (kind != (type == 4 ? 0 : type)) return 0;
    if (whole) return strcmp(have, want) == 0 || (type == 4 && strcmp(local, want) == 0);
    return strncmp(have, want, strlen(want)) == 0 || (type == 4 && strncmp(local, want, strlen(want)) == 0);
}

static int streets_fit(const char *a, const char *b) {
    size_t n = strlen(a) < strlen(b) ? strlen(a) : strlen(b);
    return n > 0 && strncasecmp(a, b, n) == 0;
}

int TBInitEx(const char *productPath, const char *tempPath, const char *workPath, int *refCount, char *error, int size) {
    Book *book = load(getenv("TFD_PHONEBOOK"), error, size);
    int h = book ? new_handle(BOOK) : 0;
    if (!h) return 0;
    handles[h - 1].book = book;
    *refCount = ++opened;
    return h;
}

void TBGetAboutBoxInformation(char *text, int size) {
    char about[1024];
    snprintf(about, sizeof about, "Telefonbuch-Stand-in (stubs/Tfd), Verzeichnis %s", getenv("TFD_PHONEBOOK") ? getenv("TFD_PHONEBOOK") : "");
    copy(text, size, about);
}

int TBGetPhonebookVersionInfo(char *productPath, char *productId, char *productUse, char *dataVersion) { return 0; }

void TBExit(int hPhonebook) {
    Handle *h = get(hPhonebook, BOOK);
    if (!h) return;
    for (int i = 0; i < h->book->count; i++) free(h->book->entry[i].field[0]);
    free(h->book->entry);
    free(h->book);
    h->kind = FREE;
    opened--;
}

void TBGetLastErrorString(int hPhonebook, char *text, int size) {
    Handle *h = get(hPhonebook, BOOK);
    copy(text, size, h ? h->book->error : "ungültiges Telefonbuch");
}

int TBSearch(int hPhonebook, const char *name, const char *firstname, const char *profession, const char *city,
             const char *street, const char *zipCode, const char *areaCode, const char *radius, int x, int y,
             int areaCodeType, int zipCodeType, int searchType, int hWndProgress, int *numberOfResults, int32_t *errorCode) {
    Handle *h = get(hPhonebook, BOOK);
    double km = radius ? atof(radius) : 0;
    *numberOfResults = 0;
    if (!h) { *errorCode = -1; return 0; }
    const char *criteria[] = { name, firstname, profession, city, street, zipCode, areaCode };
    int given = km > 0;
    for (int i = 0; i < 7; i++) given |= criteria[i] && *criteria[i];
    if (!given) { *errorCode = -6; copy(h->book->error, 256, "Bitte geben Sie einen Suchbegriff ein."); return 0; }
    if (zipCodeType != 0 && zipCode && *zipCode) {
        *errorCode = -2;
        snprintf(h->book->error, 256, "Gebietsart %d ist im Telefonbuch nicht enthalten.", zipCodeType);
        return 0;
    }
    int r = new_handle(RESULT);
    if (!r) { *errorCode = -3; copy(h->book->error, 256, "keine freien Handles"); return 0; }
    Handle *result = &handles[r - 1];
    for (int i = 0; i < h->book->count && result->count < MAX_HITS; i++) {
        Entry *e = &h->book->entry[i];
        int fits = starts(e->field[0], name) && starts(e->field[1], firstname) && starts(e->field[3], profession)
                && starts(e->field[18], city) && starts(e->field[15], street) && starts(e->field[17], zipCode)
                && (km <= 0 || hypot(e->x - x, e->y - y) <= km * 1000);
        if (fits && areaCode && *areaCode) {
            int number = number_fits(e->field[19], e->field[20], areaCode, areaCodeType, searchType == 32);
            for (int s = 0; s < e->subs; s++) number |= number_fits(e->sub[s][0], e->sub[s][1], areaCode, areaCodeType, searchType == 32);
            fits = number;
        }
        if (fits) result->hit[result->count++] = e;
    }
    *numberOfResults = result->count;
    return r;
}

int TBGetRecord(int hResult, int record, int onlyVisible, int hRecord) {
    Handle *result = get(hResult, RESULT);
    if (!result || record < 0 || record >= result->count) return 0;
    int h = get(hRecord, RECORD) ? hRecord : new_handle(RECORD);
    if (h) handles[h - 1].entry = result->hit[record];
    return h;
}

int TBGetNumberOfSubRecords(int hRecord) {
    Handle *h = get(hRecord, RECORD);
    return h ? h->entry->subs : 0;
}

int TBGetSubRecord(int hRecord, int subRecord, int hSubRecord) {
    Handle *record = get(hRecord, RECORD);
    if (!record || subRecord < 0 || subRecord >= record->entry->subs) return 0;
    int h = get(hSubRecord, SUBRECORD) ? hSubRecord : new_handle(SUBRECORD);
    if (h) { handles[h - 1].entry = record->entry; handles[h - 1].sub = subRecord; }
    return h;
}

int TBGetRecordField(int hRecord, int field, char *value, int size) {
    Handle *record = get(hRecord, RECORD), *sub = get(hRecord, SUBRECORD);
    if (field < 0 || field >= FIELDS || (!record && !sub)) return 0;
    if (record) copy(value, size, record->entry->field[field]);
    else copy(value, size, field == 19 || field == 20 ? sub->entry->sub[sub->sub][field - 19] : "");
    return 1;
}

int TBGetGeoCoordinates(int hPhonebook, const char *zipCode, const char *street, int *x, int *y) {
    Handle *h = get(hPhonebook, BOOK);
    if (!h) return 0;
    for (int i = 0; i < h->book->count; i++) {
        Entry *e = &h->book->entry[i];
        if (zipCode && *zipCode && strcmp(e->field[17], zipCode) == 0 && street && streets_fit(e->field[15], street)) {
            *x = (int)e->x; *y = (int)e->y;
            return 1;
        }
    }
    snprintf(h->book->error, 256, "Strasse/PLZ nicht gefunden: %s %s", street ? street : "", zipCode ? zipCode : "");
    return 0;
}

void TBReleaseHandle(int hHandle) {
    if (get(hHandle, RESULT) || get(hHandle, RECORD) || get(hHandle, SUBRECORD)) handles[hHandle - 1].kind = FREE;
}
