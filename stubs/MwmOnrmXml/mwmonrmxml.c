/* Stand-in for the ÖNORM reader library MwmOnrmXml.dll (not its code), for 017 OeNormXML under Mono on Linux.
 * It reads a plain LV file (UTF-8 text), not the ÖNORM A 2063 XML of the real library:
 *   first line   ONORM-LV;<LV-Bezeichnung>
 *   then one entry a line, fields separated by ';' ('#' starts a comment line, empty lines are skipped):
 *   Typ;PosArt;OZ;OZ formatiert;Einheit;Menge;EP;GP;Kurztext;Langtext
 *   Typ: LV, HG, OG, LG, ULG, UNGETEILTEPOS, GRUNDTEXT, FOLGEPOS, POS (MWMONRMXML_TYP_* 1-9) or the number;
 *   PosArt: NOTDEFINED, NORMAL, NORMAL_VARIANTE, WAHL, EVENTUAL (MWMONRMXML_POSART_* 0-4), the number, or empty (0);
 *   Menge, EP, GP: numbers with '.' or ',' as decimal sign, empty = no value; Langtext: "\n" is a line break.
 * Only the import functions OeNormImpExp.vb calls (ImpInit, ImpTestFile, ImpOpen, ImpHeader, ImpPos, ImpGetText,
 * ImpGetError, ImpClose, ImpDeinit); structures packed to 4 bytes as in MwmOnrmXml.vb, their strings UTF-16; the
 * String arguments of the Declares (VBByRefStr) come from Mono as UTF-8. ImpInit takes the licence-key argument and checks none: it stands in for the reader only.
 * ImpGetText returns the long text (MWMONRMXML_TEXTTYP_PLAINASCII), at most 999 characters a call (OENORMTEXT holds
 * 1000). Build (build.sh): gcc -shared -fPIC -O2 -o bin/libMwmOnrmXml.so mwmonrmxml.c */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef uint16_t wchar;
#pragma pack(push, 4)
typedef struct { double dftVal; int32_t bNotEmpty; } Dbl;
typedef struct { int32_t bNotEmpty; Dbl dblGesamt, dblPreisanteil1, dblPreisanteil2; } Betrag;
typedef struct { int32_t bNotEmpty; Betrag btgSumme; Dbl p1, p2, proz; Betrag btgNAErgebnis, btgSummeInklNA; } Gruppensumme;
typedef struct {
  int16_t wType, wPreiserstellungsverfahren;
  wchar szOz[13], szOzFormatted[20], szKurzText[61], szKurzTextLuecke[11], szEinheit[4];
  int16_t wPosArt;
  wchar szZZ[3];
  int32_t nVariante, bWesentlichePosition, bGarantierteAngebotsSumme, nTeilAngebotsKz, nLeistungsTeil, nTeilSummenKz;
  Dbl dblLvMenge;
  int32_t bNichtAngeboten;
  Betrag btgEP;
  Dbl dblGP, dblUSTProz;
  Gruppensumme grpsum;
  wchar szCheck[4];
} Position;
/* the leading fields of MwmOnrmXmlHeader, up to the LV name */
typedef struct {
  int16_t wLvArt, wLvGliederung;
  wchar szOzMaske[13], szMDErstelltAm[20], szMDDateiname[61], szMDProgrammSystem[61], szMDProgrammVersion[61];
  int32_t bZN[7];
  wchar szKDLvCode[61], szKDVorhaben[61], szKDLvBez[61];
} HeaderStart;
typedef struct { int16_t wType; wchar szText[1024]; int32_t nLineNr, nColNr; } Error;
#pragma pack(pop)

#define TEXT_CHARS 1000
#define MAX_ERRORS 16
typedef struct { Position pos; wchar *text; int textLen; } Entry;
typedef struct {
  int used, count, next, current, textOffset, errors;
  Entry *entry;
  char name[4096], lvBez[256];
  Error error[MAX_ERRORS];
} Reader;
static Reader readers[64];

static const char *TYPES[] = { "", "LV", "HG", "OG", "LG", "ULG", "UNGETEILTEPOS", "GRUNDTEXT", "FOLGEPOS", "POS" };
static const char *POSARTS[] = { "NOTDEFINED", "NORMAL", "NORMAL_VARIANTE", "WAHL", "EVENTUAL" };

static Reader *get(int h) { return h > 0 && h <= 64 && readers[h - 1].used ? &readers[h - 1] : NULL; }

/* UTF-8 to UTF-16, at most max-1 units and a terminating 0; returns the units written */
static int utf16(wchar *dst, int max, const char *src) {
  int n = 0;
  const unsigned char *s = (const unsigned char *)src;
  while (*s && n < max - 1) {
    unsigned c = *s++;
    if (c >= 0xF0 && s[0] && s[1] && s[2]) { c = ((c & 7) << 18) | ((s[0] & 63) << 12) | ((s[1] & 63) << 6) | (s[2] & 63); s += 3; }
    else if (c >= 0xE0 && s[0] && s[1]) { c = ((c & 15) << 12) | ((s[0] & 63) << 6) | (s[1] & 63); s += 2; }
    else if (c >= 0xC0 && s[0]) { c = ((c & 31) << 6) | (s[0] & 63); s += 1; }
    if (c >= 0x10000) {
      if (n + 2 > max - 1) break;
      c -= 0x10000; dst[n++] = 0xD800 | (c >> 10); dst[n++] = 0xDC00 | (c & 0x3FF);
    } else dst[n++] = (wchar)c;
  }
  dst[n] = 0;
  return n;
}

static void addError(Reader *r, int line, const char *text) {
  if (r->errors >= MAX_ERRORS) return;
  Error *e = &r->error[r->errors++];
  memset(e, 0, sizeof *e);
  e->wType = 2; /* MWMONRMXML_ERRTYP_ERROR */
  e->nLineNr = line;
  utf16(e->szText, 1024, text);
}

/* a label of the list or a number; -1 if neither */
static int code(const char *s, const char **labels, int n, int empty) {
  if (!*s) return empty;
  for (int i = 0; i < n; i++) if (*labels[i] && strcmp(s, labels[i]) == 0) return i;
  char *end; long v = strtol(s, &end, 10);
  return *end || v < 0 || v >= n ? -1 : (int)v;
}

/* '.' or ',' as decimal sign, independent of the locale; returns 0 for a malformed number */
static int number(const char *s, Dbl *d) {
  double v = 0, f = 0.1; int neg = 0, digits = 0, frac = 0;
  d->bNotEmpty = 0; d->dftVal = 0;
  if (!*s) return 1;
  if (*s == '-') { neg = 1; s++; }
  for (; *s; s++) {
    if (*s >= '0' && *s <= '9') { if (frac) { v += (*s - '0') * f; f /= 10; } else v = v * 10 + (*s - '0'); digits++; }
    else if ((*s == '.' || *s == ',') && !frac) frac = 1;
    else return 0;
  }
  if (!digits) return 0;
  d->dftVal = neg ? -v : v; d->bNotEmpty = 1;
  return 1;
}

static char *readLine(FILE *f) {
  static char buf[65536];
  if (!fgets(buf, sizeof buf, f)) return NULL;
  buf[strcspn(buf, "\r\n")] = 0;
  return buf;
}

static char *firstLine(FILE *f) {
  char *l = readLine(f);
  if (l && (unsigned char)l[0] == 0xEF && (unsigned char)l[1] == 0xBB && (unsigned char)l[2] == 0xBF) l += 3;
  return l && strncmp(l, "ONORM-LV", 8) == 0 && (l[8] == 0 || l[8] == ';') ? l : NULL;
}

int MwmOnrmXmlImpInit(int32_t *hOenorm, const char *licenseId, Error *err) {
  (void)licenseId;
  for (int i = 0; i < 64; i++)
    if (!readers[i].used) { memset(&readers[i], 0, sizeof readers[i]); readers[i].used = 1; *hOenorm = i + 1; return 1; }
  memset(err, 0, sizeof *err); err->wType = 3; utf16(err->szText, 1024, "Zu viele offene Leser");
  return 0;
}

int MwmOnrmXmlImpTestFile(int32_t h, const char *path) {
  Reader *r = get(h);
  if (!r) return 0;
  FILE *f = fopen(path, "rb");
  if (!f) { addError(r, 0, "Datei nicht gefunden"); return 0; }
  int ok = firstLine(f) != NULL;
  fclose(f);
  if (!ok) addError(r, 1, "Kopfzeile ONORM-LV fehlt");
  return ok;
}

int MwmOnrmXmlImpOpen(int32_t h, const char *path) {
  Reader *r = get(h); char msg[300];
  if (!r) return 0;
  FILE *f = fopen(path, "rb");
  char *l = f ? firstLine(f) : NULL;
  if (!l) { if (f) fclose(f); addError(r, 1, "Datei kann nicht als ÖNORM-LV gelesen werden"); return 0; }
  snprintf(r->lvBez, sizeof r->lvBez, "%s", l[8] ? l + 9 : "");
  const char *base = strrchr(path, '/'); base = base ? base + 1 : path;
  snprintf(r->name, sizeof r->name, "%s", base);
  char *dot = strrchr(r->name, '.'); if (dot) *dot = 0;
  int cap = 0, lineNr = 1;
  while ((l = readLine(f))) {
    lineNr++;
    if (!*l || *l == '#') continue;
    char *field[10] = { 0 }; int n = 0;
    for (char *p = l, *sep; n < 10; p = sep + 1) {  /* the Langtext takes the rest of the line */
      field[n++] = p;
      if (n == 10 || !(sep = strchr(p, ';'))) break;
      *sep = 0;
    }
    if (n < 9) { snprintf(msg, sizeof msg, "Zeile %d: zu wenige Felder", lineNr); addError(r, lineNr, msg); break; }
    if (r->count == cap) { cap = cap ? cap * 2 : 64; r->entry = realloc(r->entry, cap * sizeof(Entry)); }
    Entry *e = &r->entry[r->count]; memset(e, 0, sizeof *e);
    int typ = code(field[0], TYPES, 10, -1), art = code(field[1], POSARTS, 5, 0);
    if (typ < 1 || art < 0 || !number(field[5], &e->pos.dblLvMenge) || !number(field[6], &e->pos.btgEP.dblGesamt)
        || !number(field[7], &e->pos.dblGP)) {
      snprintf(msg, sizeof msg, "Zeile %d: Typ, PosArt oder Zahl ungültig", lineNr); addError(r, lineNr, msg); break;
    }
    e->pos.wType = typ; e->pos.wPosArt = art;
    e->pos.btgEP.bNotEmpty = e->pos.btgEP.dblGesamt.bNotEmpty;
    utf16(e->pos.szOz, 13, field[2]); utf16(e->pos.szOzFormatted, 20, field[3]);
    utf16(e->pos.szEinheit, 4, field[4]); utf16(e->pos.szKurzText, 61, field[8]);
    const char *lang = n > 9 ? field[9] : "";
    char *t = malloc(strlen(lang) * 2 + 1), *q = t;
    for (const char *p = lang; *p; p++)
      if (p[0] == '\\' && p[1] == 'n') { *q++ = '\r'; *q++ = '\n'; p++; } else *q++ = *p;
    *q = 0;
    e->text = malloc((strlen(t) + 1) * sizeof(wchar));
    e->textLen = utf16(e->text, (int)strlen(t) + 1, t);
    free(t);
    r->count++;
  }
  fclose(f);
  return r->errors == 0;
}

int MwmOnrmXmlImpHeader(int32_t h, HeaderStart *header) {
  Reader *r = get(h);
  if (!r) return 0;
  utf16(header->szMDDateiname, 61, r->name);
  utf16(header->szKDLvBez, 61, r->lvBez);
  return 1;
}

int MwmOnrmXmlImpPos(int32_t h, Position *pos) {
  Reader *r = get(h);
  if (!r || r->next >= r->count) return 0;
  r->current = r->next++;
  r->textOffset = 0;
  *pos = r->entry[r->current].pos;
  return 1;
}

int32_t MwmOnrmXmlImpGetText(int32_t h, int16_t targetType, wchar *text, int32_t sizeInChars, int32_t cont) {
  Reader *r = get(h);
  (void)targetType;
  if (!r || r->next == 0) return 0;
  Entry *e = &r->entry[r->current];
  if (sizeInChars == 0) return e->textLen;
  if (!cont) r->textOffset = 0;
  int n = (sizeInChars > TEXT_CHARS ? TEXT_CHARS : sizeInChars) - 1;
  if (n > e->textLen - r->textOffset) n = e->textLen - r->textOffset;
  if (n < 0) n = 0;
  memcpy(text, e->text + r->textOffset, n * sizeof(wchar));
  text[n] = 0;
  r->textOffset += n;
  return n;
}

int MwmOnrmXmlImpGetError(int32_t h, Error *err) {
  Reader *r = get(h);
  if (!r || r->errors == 0) return 0;
  *err = r->error[0];
  memmove(&r->error[0], &r->error[1], --r->errors * sizeof(Error));
  return 1;
}

void MwmOnrmXmlImpClose(int32_t h) {
  Reader *r = get(h);
  if (!r) return;
  for (int i = 0; i < r->count; i++) free(r->entry[i].text);
  free(r->entry); r->entry = NULL; r->count = r->next = 0;
}

void MwmOnrmXmlImpDeinit(int32_t h) {
  Reader *r = get(h);
  if (r) { MwmOnrmXmlImpClose(h); r->used = 0; }
}
