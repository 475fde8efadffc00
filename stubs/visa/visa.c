/* Stand-in for the native VISA library VISA32.DLL and for the measuring instruments behind it
 * (a spectrum analyser and a signal generator), for tests on a machine that has neither.
 * Used under Mono/Linux only: InstControl.VISA (010_VelreFenBELLERIX/src/InstControl/VISA.vb)
 * declares `Lib "VISA32.DLL"`; Mono finds this library as libVISA32.DLL.so on LD_LIBRARY_PATH.
 * It opens no socket and no device: resource strings are only parsed. Exports only the 14 vi*
 * functions the code reaches, with the 32-bit int/short arguments VISA.vb declares.
 * Behind each resource a simulated instrument answers from its own state: set values are read
 * back, traces / I/Q data / RMS results are computed from its settings and its input signal
 * (the opened generator's output, else a tone at the centre frequency), errors go to a queue.
 * Environment: VISA_STUB_IDN (analyser model, default FSQ26), VISA_STUB_GEN_IDN (SMU200A),
 * VISA_STUB_OPT / VISA_STUB_GEN_OPT (*OPT? lists), VISA_STUB_TONE_DBM (-20), VISA_STUB_PATHLOSS_DB (0).
 * Resources: "<TCPIP|GPIB|USB|ASRL|RSIB|VXI>[n]::<address>[::...]"; "gen"/"smu" in the address
 * makes a generator; "NOSUCH" -> VI_ERROR_RSRC_NFOUND; "TMO" -> a device that never answers. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <math.h>
#include <pthread.h>
#include <unistd.h>

#define OK 0
#define SUCCESS_EVENT_EN 0x3FFF0002
#define SUCCESS_TERM_CHAR 0x3FFF0005
#define SUCCESS_MAX_CNT 0x3FFF0006
#define E(x) ((int)(0xBFFF0000u | (x)))
#define ERR_INV_OBJECT E(0x0E)
#define ERR_RSRC_NFOUND E(0x11)
#define ERR_INV_RSRC_NAME E(0x12)
#define ERR_TMO E(0x15)
#define ERR_NSUP_ATTR E(0x1D)
#define ERR_INV_EVENT E(0x26)
#define ERR_INV_MECH E(0x27)
#define ERR_HNDLR_NINSTALLED E(0x28)
#define ERR_FILE_ACCESS E(0xA1)
#define ATTR_SEND_END 0x3FFF0016
#define ATTR_TERMCHAR 0x3FFF0018
#define ATTR_TMO 0x3FFF001A
#define ATTR_READDR 0x3FFF001B
#define ATTR_SUPPRESS_END 0x3FFF0036
#define ATTR_TERMCHAR_EN 0x3FFF0038
#define EVENT_SERVICE_REQ 0x3FFF200B
#define VENDOR "Rohde&Schwarz" /* the vendor words InstrumentID.vb checks in the *IDN? answer */

typedef int (*handler_t)(int, int, int, int);
typedef struct { char *k, *v; int n; } kv_t;                 /* store entry (files: n = length) */
typedef struct {
  char addr[128]; int gen, mute;
  kv_t *set; int nset; kv_t *file; int nfile;                 /* settings, mass memory */
  char *in; int inlen; char *out; long outlen, outpos;        /* input message, pending response */
  int err[32]; char errt[32][40]; int nerr; int esr, ese, sre, mss;
} inst_t;
typedef struct { int used, rm, owner; inst_t *d; int attr[6]; handler_t h; int user, en; } ses_t;

static pthread_mutex_t mu;
__attribute__((constructor)) static void init(void) {   /* recursive: handlers run inside calls */
  pthread_mutexattr_t a; pthread_mutexattr_init(&a); pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE); pthread_mutex_init(&mu, &a);
}
static ses_t S[64]; static inst_t *D[64]; static int nD;
static const int attrid[6] = {ATTR_SEND_END, ATTR_TERMCHAR, ATTR_TMO, ATTR_READDR, ATTR_SUPPRESS_END, ATTR_TERMCHAR_EN};
static const int attrdef[6] = {1, 10, 2000, 1, 0, 0};

static const char *env(const char *n, const char *d) { const char *v = getenv(n); return v && *v ? v : d; }
static char *dupn(const char *s, int n) { char *p = malloc(n + 1); memcpy(p, s, n); p[n] = 0; return p; }

/* ---------- store ---------- */
static kv_t *find(kv_t *t, int n, const char *k) { for (int i = 0; i < n; i++) if (!strcmp(t[i].k, k)) return &t[i]; return NULL; }
static void put(kv_t **t, int *n, const char *k, const char *v, int len) {
  kv_t *e = find(*t, *n, k);
  if (!e) { *t = realloc(*t, (*n + 1) * sizeof(kv_t)); e = &(*t)[(*n)++]; e->k = strdup(k); e->v = NULL; }
  free(e->v); e->v = dupn(v, len); e->n = len;
}
static void setv(inst_t *d, const char *k, const char *v) { put(&d->set, &d->nset, k, v, strlen(v)); }
static const char *getv(inst_t *d, const char *k) { kv_t *e = find(d->set, d->nset, k); return e ? e->v : NULL; }
static double getd(inst_t *d, const char *k) { const char *v = getv(d, k); return v ? atof(v) : 0; }

static void defaults(inst_t *d) {
  static const char *ana[] = {"FREQ:CENT", "1e+09", "FREQ:SPAN", "1e+07", "BAND:RES", "100000", "SWE:TIME", "0.01",
    "SWE:POIN", "691", "DISP:TRAC:Y:RLEV", "-10", "INP:ATT", "10", "FORM:DATA", "ASC", "INIT:CONT", "1",
    "INP:ATT:AUTO", "1", "TRAC:IQ:STAT", "0", "TRAC:IQ:SRAT", "3.2e+07", "TRAC:IQ:RLEN", "128", "INP:SEL", "RF", NULL};
  static const char *gen[] = {"FREQ", "1e+09", "POW", "-30", "OUTP", "0", "FORM:DATA", "ASC", "BB:ARB:WAV:SEL", "", NULL};
  for (int i = 0; i < d->nset; i++) { free(d->set[i].k); free(d->set[i].v); }
  d->nset = 0;
  for (const char **p = d->gen ? gen : ana; *p; p += 2) setv(d, p[0], p[1]);
}

/* ---------- status ---------- */
static void qerr(inst_t *d, int n, const char *t) {
  if (d->nerr < 32) { d->err[d->nerr] = n; snprintf(d->errt[d->nerr], 40, "%s", t); d->nerr++; }
  d->esr |= n <= -400 ? 4 : n <= -300 ? 8 : n <= -200 ? 16 : 32;
}
static int stb(inst_t *d) {
  int s = (d->nerr ? 4 : 0) | (d->outpos < d->outlen ? 16 : 0) | ((d->esr & d->ese) ? 32 : 0);
  return s | ((s & d->sre & 0xBF) ? 64 : 0);
}
static void srq(inst_t *d) {              /* MSS rising: call the service-request handlers */
  int m = (stb(d) & 64) != 0;
  if (m && !d->mss)
    for (int i = 1; i < 64; i++) if (S[i].used && S[i].d == d && S[i].h && S[i].en) S[i].h(i, EVENT_SERVICE_REQ, 0, S[i].user);
  d->mss = m;
}

/* ---------- answers ---------- */
static void outn(inst_t *d, const void *p, long n) {
  d->out = realloc(d->out, d->outlen + n + 1); memcpy(d->out + d->outlen, p, n); d->outlen += n;
}
static void outs(inst_t *d, const char *s) { outn(d, s, strlen(s)); }
static void outf(inst_t *d, const char *f, double v) { char b[64]; snprintf(b, 64, f, v); outs(d, b); }
static void block(inst_t *d, const void *p, long n) { char h[32]; snprintf(h, 32, "%ld", n); outf(d, "#%.0f", strlen(h)); outs(d, h); outn(d, p, n); }
static int fsize(inst_t *d) { const char *f = getv(d, "FORM:DATA"); return strncasecmp(f, "REAL", 4) ? 0 : strstr(f, "64") ? 8 : 4; }
static void values(inst_t *d, const double *v, long n) {  /* ASCII list or REAL block in the set format */
  int w = fsize(d);
  if (!w) { for (long i = 0; i < n; i++) { if (i) outs(d, ","); outf(d, "%.7g", v[i]); } return; }
  char *b = malloc(n * w); for (long i = 0; i < n; i++) { if (w == 4) { float f = v[i]; memcpy(b + 4 * i, &f, 4); } else memcpy(b + 8 * i, &v[i], 8); }
  block(d, b, n * w); free(b);
}

/* ---------- the simulated measurement ---------- */
static const char *model(inst_t *d) { return env(d->gen ? "VISA_STUB_GEN_IDN" : "VISA_STUB_IDN", d->gen ? "SMU200A" : "FSQ26"); }
static double fmax_of(inst_t *d) { const char *m = model(d);
  while (*m && !isdigit((unsigned char)*m)) m++; double g = atof(m); return (g == 26 ? 26.5 : g > 0 ? g : 3) * 1e9; }
static int opened(inst_t *d) { for (int i = 1; i < 64; i++) if (S[i].used && S[i].d == d) return 1; return 0; }
static int input(double *f, double *l) { /* the signal at the analyser input: open generator's output, else a tone */
  for (int i = 0; i < nD; i++) if (D[i]->gen && opened(D[i])) {
    if (getd(D[i], "OUTP") == 0) return 0;
    *f = getd(D[i], "FREQ"); *l = getd(D[i], "POW") - atof(env("VISA_STUB_PATHLOSS_DB", "0")); return 1; }
  return -1;
}
static double noise(inst_t *d) { return -174 + 10 * log10(getd(d, "BAND:RES")) + 24 + getd(d, "INP:ATT"); }
static double level_at(inst_t *d, double f, int peak, unsigned *seed) {   /* dBm in RBW at f */
  double ft = getd(d, "FREQ:CENT"), lt = atof(env("VISA_STUB_TONE_DBM", "-20")), rbw = getd(d, "BAND:RES");
  int in = input(&ft, &lt);
  *seed = *seed * 1103515245u + 12345u;
  double n = noise(d) + ((*seed >> 16) % 1000) / 1000.0 - 0.5 + (peak ? 5 : 0);
  double p = pow(10, n / 10);
  if (in) p += pow(10, (lt - 12 * pow((f - ft) / rbw, 2)) / 10);
  return 10 * log10(p);
}
static int trace(inst_t *d, int t, double *v, int n) {
  char k[32], n1[8] = ""; if (t > 1) snprintf(n1, 8, "%d", t);
  snprintf(k, 32, "DET%s:FUNC", n1); const char *det = getv(d, k); snprintf(k, 32, "DISP:TRAC%s:MODE", n1);
  const char *mode = getv(d, k);
  int peak = (det && !strncasecmp(det, "POS", 3)) || (mode && !strncasecmp(mode, "MAXH", 4));
  double c = getd(d, "FREQ:CENT"), s = getd(d, "FREQ:SPAN"); unsigned seed = 1 + t;
  for (int i = 0; i < n; i++) v[i] = level_at(d, c - s / 2 + (n > 1 ? s * i / (n - 1) : 0), peak, &seed);
  return n;
}
static double rms(inst_t *d) {
  int n = (int)getd(d, "SWE:POIN"); double *v = malloc(n * sizeof(double)), p = 0; trace(d, 1, v, n);
  for (int i = 0; i < n; i++) p += pow(10, v[i] / 10);
  free(v); return 10 * log10(p / n);
}
static int powcond(inst_t *d) {   /* 1 RF overload, 2 underload, 4 IF overload */
  double f, l = atof(env("VISA_STUB_TONE_DBM", "-20")); if (input(&f, &l) == 0) l = -200;
  double att = getd(d, "INP:ATT"), ref = getd(d, "DISP:TRAC:Y:RLEV");
  return (l - att > 0 ? 1 : 0) | (l < ref - 60 && l > -200 ? 2 : 0) | (l > ref + 3 ? 4 : 0);
}
static void iqdata(inst_t *d) {   /* I chunk, Q chunk, ... in half-blocks of 524288 pairs */
  long n = (long)getd(d, "TRAC:IQ:RLEN"); double fs = getd(d, "TRAC:IQ:SRAT"), ft = getd(d, "FREQ:CENT");
  double l = atof(env("VISA_STUB_TONE_DBM", "-20")); int in = input(&ft, &l);
  double a = in ? sqrt(50 * pow(10, (l - 30) / 10)) : 0, df = ft - getd(d, "FREQ:CENT");
  double *v = malloc(2 * n * sizeof(double)); long o = 0;
  for (long s = 0; s < n; s += 524288) for (int q = 0; q < 2; q++)
    for (long i = s; i < n && i < s + 524288; i++) v[o++] = a * (q ? sin(2 * M_PI * df * i / fs) : cos(2 * M_PI * df * i / fs));
  values(d, v, 2 * n); free(v);
}

/* ---------- parser ---------- */
static const char *roots = " FREQ BAND BWID SWE DISP INP TRAC CALC INIT FORM SYST ROSC DET STAT MMEM DIAG HCOP INST CONF"
  " FETC READ LIST POW AVER IQ VOLT TRIG OUTP BB ABOR UNIT MARK SOUR ";
static double num(const char *s, int *ok) {  /* number with SI prefix / unit, ON/OFF */
  char *e; while (*s == ' ') s++;
  if (!strncasecmp(s, "ON", 2) && !isalnum((unsigned char)s[2])) { *ok = 1; return 1; }
  if (!strncasecmp(s, "OFF", 3) && !isalnum((unsigned char)s[3])) { *ok = 1; return 0; }
  double v = strtod(s, &e); *ok = e != s && (isdigit((unsigned char)*s) || *s == '-' || *s == '+' || *s == '.');
  if (!*ok) return 0;
  char u[8] = {0}; for (int i = 0; i < 7 && isalpha((unsigned char)e[i]); i++) u[i] = toupper((unsigned char)e[i]);
  if (!strcmp(u, "GHZ")) v *= 1e9; else if (!strcmp(u, "MHZ") || !strcmp(u, "MAHZ")) v *= 1e6; else if (!strcmp(u, "KHZ")) v *= 1e3;
  else if (!strcmp(u, "MS")) v *= 1e-3; else if (!strcmp(u, "US")) v *= 1e-6; else if (!strcmp(u, "NS")) v *= 1e-9; else if (!strcmp(u, "MV")) v *= 1e-3;
  return v;
}
/* one header -> normalised key (short forms, suffix 1 dropped, default nodes SENS/SOUR1/WIND left out) */
static void normal(const char *h, char *key) {
  char node[64]; *key = 0; const char *p = h;
  while (*p) {
    int n = 0; while (*p == ':') p++; while (*p && *p != ':' && n < 63) node[n++] = toupper((unsigned char)*p++); node[n] = 0;
    if (!n) break;
    int q = n; while (q > 0 && isdigit((unsigned char)node[q - 1])) q--;
    char suf[8]; snprintf(suf, 8, "%s", node + q); node[q] = 0;
    if (q > 4) node[isalpha((unsigned char)node[3]) && strchr("AEIOU", node[3]) ? 3 : 4] = 0;
    if (!strcmp(suf, "1")) *suf = 0;
    if ((!strcmp(node, "SENS") || !strcmp(node, "WIND") || (!strcmp(node, "SOUR") && !*suf)) ) continue;
    if (!strcmp(node, "BWID")) strcpy(node, "BAND");
    if (*key) strcat(key, ":");
    strcat(key, node); strcat(key, suf);
  }
  if (!strcmp(key, "BAND")) strcpy(key, "BAND:RES");
  if (!strcmp(key, "FORM")) strcpy(key, "FORM:DATA");
  if (!strcmp(key, "OUTP:STAT")) strcpy(key, "OUTP");
  if (!strcmp(key, "SYST:ERR:NEXT")) strcpy(key, "SYST:ERR");
  if (!strcmp(key, "FREQ:CW") || !strcmp(key, "FREQ:FIX")) strcpy(key, "FREQ");
  if (!strcmp(key, "POW:LEV") || !strcmp(key, "POW:LEV:IMM:AMPL")) strcpy(key, "POW");
}
static void unquote(const char *s, char *o, int n) {
  while (*s == ' ' || *s == '\'' || *s == '"') s++;
  snprintf(o, n, "%s", s); int l = strlen(o); while (l && strchr(" '\"", o[l - 1])) o[--l] = 0;
}
static const char *dflt_range(const char *k, double *lo, double *hi, inst_t *d) {
  *lo = 0; *hi = fmax_of(d);
  if (!strcmp(k, "BAND:RES")) { *lo = 10; *hi = 5e7; } else if (!strcmp(k, "SWE:TIME")) { *lo = 1e-6; *hi = 16000; }
  else if (!strcmp(k, "INP:ATT")) *hi = 75; else if (!strcmp(k, "DISP:TRAC:Y:RLEV")) { *lo = -130; *hi = 30; }
  else if (!strcmp(k, "POW")) { *lo = -145; *hi = 20; } else if (!strcmp(k, "TRAC:IQ:RLEN")) { *lo = 1; *hi = 16776704; }
  else if (strcmp(k, "FREQ:CENT") && strcmp(k, "FREQ:SPAN") && strcmp(k, "FREQ")) return NULL;
  return k;
}
static void command1(inst_t *d, char *c, int len, char *path) {
  char hdr[160], key[160], arg[256]; int h = 0;
  while (len && (*c == ' ' || *c == '\n' || *c == '\r')) { c++; len--; }
  while (len && (c[len - 1] == ' ' || c[len - 1] == '\n' || c[len - 1] == '\r')) len--;
  if (!len || (len == 1 && *c == ':')) return;
  while (h < len && c[h] != ' ' && h < 159) h++;
  int q = c[h - 1] == '?'; const char *a = c + h; int alen = len - h;
  while (alen && *a == ' ') { a++; alen--; }
  snprintf(hdr, sizeof hdr, "%.*s", h - q, c); snprintf(arg, sizeof arg, "%.*s", alen > 255 ? 255 : alen, a);
  if (*hdr == '*') {                                  /* common commands */
    for (char *p = hdr; *p; p++) *p = toupper((unsigned char)*p);
    if (!strcmp(hdr, "*IDN") && q) { char b[200];
      snprintf(b, 200, "%s,%s,%s,%s", VENDOR, model(d), "000000/000", d->gen ? "1.60" : "4.75"); outs(d, b); }
    else if (!strcmp(hdr, "*OPT") && q) outs(d, d->gen ? env("VISA_STUB_GEN_OPT", "SMU-B9,SMU-B10,SMU-B13,SMU-K40") : env("VISA_STUB_OPT", "B4,B25,B72,K70"));
    else if (!strcmp(hdr, "*OPC")) { if (q) outs(d, "1"); else d->esr |= 1; }
    else if (!strcmp(hdr, "*RST")) defaults(d);
    else if (!strcmp(hdr, "*CLS")) { d->esr = 0; d->nerr = 0; }
    else if (!strcmp(hdr, "*WAI")) ;
    else if (!strcmp(hdr, "*ESE")) { if (q) outf(d, "%.0f", d->ese); else d->ese = atoi(arg) & 255; }
    else if (!strcmp(hdr, "*SRE")) { if (q) outf(d, "%.0f", d->sre); else d->sre = atoi(arg) & 255; }
    else if (!strcmp(hdr, "*ESR") && q) { outf(d, "%.0f", d->esr); d->esr = 0; }
    else if (!strcmp(hdr, "*STB") && q) outf(d, "%.0f", stb(d));
    else if (!strcmp(hdr, "*TST") && q) outs(d, "0");
    else qerr(d, -113, "Undefined header");
    return;
  }
  if (*hdr == ':') { *path = 0; } else if (*path) { char t[200]; snprintf(t, 200, "%s:%s", path, hdr); snprintf(hdr, 160, "%s", t); }
  char *lc = strrchr(hdr, ':'); if (lc) snprintf(path, 160, "%.*s", (int)(lc - hdr), hdr); else *path = 0;
  normal(hdr, key);
  char root[32]; snprintf(root, 32, " %s", key); char *e = root + 1; while (*e && *e != ':' && !isdigit((unsigned char)*e)) e++; *e = 0; strcat(root, " ");
  if (!strstr(roots, root)) { qerr(d, -113, "Undefined header"); return; }
  char name[200]; unquote(arg, name, sizeof name);
  if (q) {                                            /* queries computed from the state */
    double v[8192], lo, hi;
    if (!strcmp(key, "SYST:ERR")) { if (!d->nerr) outs(d, "0,\"No error\""); else { char b[64]; snprintf(b, 64, "%d,\"%s\"", d->err[0], d->errt[0]); outs(d, b);
        memmove(d->err, d->err + 1, --d->nerr * sizeof(int)); memmove(d->errt, d->errt + 1, d->nerr * 40); } }
    else if ((!strcmp(key, "TRAC") || (!strncmp(key, "TRAC", 4) && strstr(key, ":DATA") && !strstr(key, "IQ"))) && !strncasecmp(arg, "TRACE", 5)) {
      int n = (int)getd(d, "SWE:POIN"); if (n > 8192) n = 8192; values(d, v, trace(d, atoi(arg + 5) ? atoi(arg + 5) : 1, v, n)); }
    else if (!strcmp(key, "TRAC:IQ:DATA")) iqdata(d);
    else if (!strcmp(key, "MMEM:DATA")) { kv_t *f = find(d->file, d->nfile, name); if (f) block(d, f->v, f->n); else qerr(d, -256, "File name not found"); }
    else if (!strncmp(key, "CALC:MARK:FUNC:SUMM:", 20) && strstr(key, ":RES")) outf(d, "%.3f", strstr(key, "PPE") ? rms(d) + 3 : rms(d));
    else if (!strcmp(key, "STAT:QUES:POW:COND")) outf(d, "%.0f", powcond(d));
    else if (!strcmp(key, "STAT:QUES:FREQ:COND")) outf(d, "%.0f", getd(d, d->gen ? "FREQ" : "FREQ:CENT") > fmax_of(d));
    else if (!strcmp(key, "DIAG:SERV:HWIN")) { char b[200]; int n = strcspn(model(d), "0123456789 -");
      snprintf(b, 200, "\"%.*s|000001|0000.0001.00|4.75\",\"RF_ATT|000002|0000.0002.00|1.0\",\"IF_FILTER|000003|0000.0003.00|1.0\"", n, model(d)); outs(d, b); }
    else if (!strcmp(key, "DIAG:SERV:SFUN")) { const char *s = strstr(arg, "SELFTEST"); int ch = s ? atoi(s + 8) : 0; outf(d, "%.4f", 0.5 * ch + 0.001 * getd(d, "INP:ATT")); }
    else if (!strcmp(key, "DIAG:BGIN:CAT")) outs(d, "MAINBOARD1,ATTENUATOR1,DAC1,SYNTH1");
    else if (!strcmp(key, "DIAG:BGIN")) { char b[240]; snprintf(b, 240, "\"%s|0000.%04d.00|%06d|1.0\"", name, (int)strlen(name), (int)strlen(name)); outs(d, b); }
    else if (*arg && dflt_range(key, &lo, &hi, d) && (!strncasecmp(arg, "MIN", 3) || !strncasecmp(arg, "MAX", 3))) outf(d, "%.12g", toupper((unsigned char)arg[1]) == 'I' ? lo : hi);
    else { const char *s = getv(d, key); if (!s) s = "0";
      int ok; num(s, &ok); if (ok || !*s) outs(d, *s ? s : "\"\""); else if (*s == '\'' || *s == '"') { char b[240]; unquote(s, name, 200); snprintf(b, 240, "\"%s\"", name); outs(d, b); } else outs(d, s); }
    return;
  }
  if (!strcmp(key, "SYST:PRES")) { defaults(d); return; }
  if (!strcmp(key, "MMEM:DATA")) {                    /* 'name',#<n><len><bytes> */
    const char *b = memchr(a, '#', alen); char nm[200]; int nl = b ? (int)(b - a) : alen;
    snprintf(nm, 200, "%.*s", nl < 199 ? nl : 199, a); char *cm = strrchr(nm, ','); if (cm) *cm = 0; unquote(nm, name, 200);
    if (!b || b + 2 > a + alen || !isdigit((unsigned char)b[1])) { qerr(d, -161, "Invalid block data"); return; }
    int nd = b[1] - '0'; char t[12]; snprintf(t, 12, "%.*s", nd, b + 2); long l = atol(t); put(&d->file, &d->nfile, name, b + 2 + nd, (int)l); return;
  }
  if (strstr(key, ":WAV:CRE")) {                      /* waveform from the running standard's settings */
    char std[64], k2[200], w[4096]; snprintf(std, 64, "%s", key); *strstr(std, ":WAV:CRE") = 0;
    snprintf(k2, 200, "%s:CLOC", std); double clk = getd(d, k2) > 0 ? getd(d, k2) : 1e6;
    int n = snprintf(w, 3000, "{TYPE: SMU-WV,0}{COMMENT: %s}{CLOCK: %.0f}{LEVEL OFFS: 0,0}{SAMPLES: 64}{WAVEFORM-257: #", std, clk);
    for (int i = 0; i < 64; i++) { short iq[2] = {(short)(32767 * cos(2 * M_PI * i / 16)), (short)(32767 * sin(2 * M_PI * i / 16))}; memcpy(w + n, iq, 4); n += 4; }
    w[n++] = '}'; put(&d->file, &d->nfile, name, w, n); return;
  }
  if (!strcmp(key, "TRAC:IQ:SET")) {                  /* filter,rbw,srate,trig,slope,pretrig,N */
    char *f[8] = {0}, t[256]; snprintf(t, 256, "%s", arg); int n = 0; for (char *p = strtok(t, ","); p && n < 8; p = strtok(NULL, ",")) f[n++] = p;
    int ok; double sr = n > 2 ? num(f[2], &ok) : 0, len = n > 6 ? num(f[6], &ok) : 0, lo, hi; dflt_range("TRAC:IQ:RLEN", &lo, &hi, d);
    if (n < 7 || sr <= 0 || len < lo || len > hi) { qerr(d, -222, "Data out of range"); return; }
    char b[32]; snprintf(b, 32, "%.12g", sr); setv(d, "TRAC:IQ:SRAT", b); snprintf(b, 32, "%.0f", len); setv(d, "TRAC:IQ:RLEN", b);
    setv(d, key, arg); return;
  }
  int ok; double v = num(arg, &ok), lo, hi; char b[64];
  if (ok && dflt_range(key, &lo, &hi, d) && (v < lo || v > hi)) { qerr(d, -222, "Data out of range"); return; }
  if (!ok && dflt_range(key, &lo, &hi, d) && (!strncasecmp(arg, "MIN", 3) || !strncasecmp(arg, "MAX", 3))) { v = toupper((unsigned char)arg[1]) == 'I' ? lo : hi; ok = 1; }
  if (ok) { snprintf(b, 64, "%.12g", v); setv(d, key, b); }
  else { for (char *p = arg; *p && *p != '\'' && *p != '"'; p++) *p = toupper((unsigned char)*p); setv(d, key, arg); }
}
static void command(inst_t *d, char *c, int len, char *path, int *answers) {   /* answers joined by ';' */
  long mark = d->outlen; if (*answers) outs(d, ";");
  command1(d, c, len, path);
  if (d->outlen == mark + (*answers ? 1 : 0)) d->outlen = mark; else (*answers)++;
}
/* a complete program message: split at ';' outside quotes and blocks */
static void message(inst_t *d, char *m, int len) {
  if (d->outpos < d->outlen) qerr(d, -410, "Query INTERRUPTED");
  free(d->out); d->out = NULL; d->outlen = d->outpos = 0;
  char path[160] = ""; int answers = 0, s = 0, quote = 0;
  for (int i = 0; i <= len; i++) {
    if (i < len && (m[i] == '\'' || m[i] == '"')) quote = quote == m[i] ? 0 : quote ? quote : m[i];
    else if (i < len && m[i] == '#' && !quote && i + 1 < len && isdigit((unsigned char)m[i + 1]) && m[i + 1] > '0') {
      int nd = m[i + 1] - '0'; char t[12]; snprintf(t, 12, "%.*s", nd, m + i + 2); i += 1 + nd + atoi(t); }
    else if (i == len || (!quote && (m[i] == ';' || m[i] == '\n'))) { command(d, m + s, i - s, path, &answers); s = i + 1; }
  }
  if (answers) outs(d, "\n");
  srq(d);
}
static int incomplete(const char *m, int len) {      /* a definite-length block still lacks bytes */
  int quote = 0;
  for (int i = 0; i < len; i++) {
    if (m[i] == '\'' || m[i] == '"') quote = quote == m[i] ? 0 : quote ? quote : m[i];
    else if (m[i] == '#' && !quote) { if (i + 1 >= len) return 1; if (!isdigit((unsigned char)m[i + 1]) || m[i + 1] == '0') continue;
      int nd = m[i + 1] - '0'; if (i + 2 + nd > len) return 1; char t[12]; snprintf(t, 12, "%.*s", nd, m + i + 2);
      long l = atol(t); if (i + 2 + nd + l > len) return 1; i += 1 + nd + l; }
  }
  return 0;
}

/* ---------- exported VISA functions ---------- */
#define SES(vi) if (vi <= 0 || vi >= 64 || !S[vi].used) { pthread_mutex_unlock(&mu); return ERR_INV_OBJECT; } ses_t *s = &S[vi]
#define DEV(vi) SES(vi); inst_t *d = s->d; if (!d) { pthread_mutex_unlock(&mu); return ERR_INV_OBJECT; }
#define RET(x) do { int r_ = (x); pthread_mutex_unlock(&mu); return r_; } while (0)
static int newses(void) { for (int i = 1; i < 64; i++) if (!S[i].used) { memset(&S[i], 0, sizeof S[i]); S[i].used = 1; memcpy(S[i].attr, attrdef, sizeof attrdef); return i; } return 0; }

int viOpenDefaultRM(int *rm) { pthread_mutex_lock(&mu); int i = newses(); if (!i) RET(E(0x72)); S[i].rm = 1; *rm = i; RET(OK); }
int viOpen(int rm, const char *desc, int mode, int tmo, int *vi) {
  (void)mode; (void)tmo; pthread_mutex_lock(&mu); *vi = 0;
  if (rm <= 0 || rm >= 64 || !S[rm].used || !S[rm].rm) RET(ERR_INV_OBJECT);
  static const char *intf[] = {"TCPIP", "GPIB", "USB", "ASRL", "RSIB", "VXI", NULL}; int ok = 0;
  for (const char **p = intf; *p; p++) if (!strncasecmp(desc, *p, strlen(*p))) { const char *q = desc + strlen(*p); while (isdigit((unsigned char)*q)) q++; ok = !strncmp(q, "::", 2) && q[2] && q[2] != ':'; }
  if (!ok) RET(ERR_INV_RSRC_NAME);
  char a[128]; snprintf(a, 128, "%s", strstr(desc, "::") + 2); for (char *p = a; *p; p++) *p = tolower((unsigned char)*p);
  if (strstr(a, "nosuch")) RET(ERR_RSRC_NFOUND);
  char *x = strstr(a, "::instr"); if (x) *x = 0;
  inst_t *d = NULL; for (int i = 0; i < nD; i++) if (!strcmp(D[i]->addr, a)) d = D[i];
  if (!d) { if (nD == 64) RET(ERR_RSRC_NFOUND); d = D[nD++] = calloc(1, sizeof(inst_t)); snprintf(d->addr, 128, "%s", a);
    d->gen = strstr(a, "gen") || strstr(a, "smu"); d->mute = strstr(a, "tmo") != NULL; defaults(d); }
  int i = newses(); if (!i) RET(E(0x72)); S[i].d = d; S[i].owner = rm; *vi = i; RET(OK);
}
int viClose(int vi) {
  pthread_mutex_lock(&mu); SES(vi);
  if (s->rm) for (int i = 1; i < 64; i++) if (S[i].used && S[i].owner == vi) S[i].used = 0;
  s->used = 0; RET(OK);
}
int viClear(int vi) { pthread_mutex_lock(&mu); DEV(vi); free(d->in); d->in = NULL; d->inlen = 0; free(d->out); d->out = NULL; d->outlen = d->outpos = 0; RET(OK); }
int viSetAttribute(int vi, int attr, int value) {
  pthread_mutex_lock(&mu); SES(vi); for (int i = 0; i < 6; i++) if (attrid[i] == attr) { s->attr[i] = value; RET(OK); } RET(ERR_NSUP_ATTR);
}
int viGetAttribute(int vi, int attr, int *value) {
  pthread_mutex_lock(&mu); SES(vi); for (int i = 0; i < 6; i++) if (attrid[i] == attr) { *value = s->attr[i]; RET(OK); } RET(ERR_NSUP_ATTR);
}
int viWrite(int vi, const void *buf, int count, int *ret) {
  pthread_mutex_lock(&mu); DEV(vi);
  d->in = realloc(d->in, d->inlen + count + 1); memcpy(d->in + d->inlen, buf, count); d->inlen += count; *ret = count;
  if ((s->attr[0] || (count && ((const char *)buf)[count - 1] == '\n')) && !incomplete(d->in, d->inlen)) {
    char *m = d->in; int n = d->inlen, blank = 1; d->in = NULL; d->inlen = 0;
    for (int i = 0; i < n; i++) if (!isspace((unsigned char)m[i])) blank = 0;
    if (!d->mute && !blank) message(d, m, n);
    free(m);
  }
  RET(OK);
}
static int waitnone(ses_t *s) { int t = s->attr[2]; pthread_mutex_unlock(&mu); usleep((t < 100 ? t : 100) * 1000); return ERR_TMO; }
static int take(ses_t *s, inst_t *d, long n) {      /* status after n bytes were taken from the response */
  d->outpos += n;
  if (d->outpos < d->outlen) return SUCCESS_MAX_CNT;
  int tc = s->attr[5] && d->outlen && (unsigned char)d->out[d->outlen - 1] == (unsigned char)s->attr[1];
  free(d->out); d->out = NULL; d->outlen = d->outpos = 0; srq(d);
  return tc ? SUCCESS_TERM_CHAR : OK;
}
int viRead(int vi, void *buf, int count, int *ret) {
  pthread_mutex_lock(&mu); DEV(vi); *ret = 0;
  if (d->outpos >= d->outlen) return waitnone(s);
  long n = d->outlen - d->outpos; if (n > count) n = count;
  memcpy(buf, d->out + d->outpos, n); *ret = (int)n; RET(take(s, d, n));
}
int viReadToFile(int vi, const char *file, int count, int *ret) {
  pthread_mutex_lock(&mu); DEV(vi); *ret = 0;
  if (d->outpos >= d->outlen) return waitnone(s);
  FILE *f = fopen(file, "wb"); if (!f) RET(ERR_FILE_ACCESS);
  long n = d->outlen - d->outpos; if (n > count) n = count;
  fwrite(d->out + d->outpos, 1, n, f); fclose(f); *ret = (int)n; RET(take(s, d, n));
}
int viReadSTB(int vi, short *status) { pthread_mutex_lock(&mu); DEV(vi); *status = (short)stb(d); RET(OK); }
int viInstallHandler(int vi, int ev, handler_t h, int user) {
  pthread_mutex_lock(&mu); SES(vi); if (ev != EVENT_SERVICE_REQ) RET(ERR_INV_EVENT); s->h = h; s->user = user; RET(OK);
}
int viUninstallHandler(int vi, int ev, handler_t h, int user) {
  (void)user; pthread_mutex_lock(&mu); SES(vi); if (ev != EVENT_SERVICE_REQ) RET(ERR_INV_EVENT);
  if (!s->h || (h && s->h != h)) RET(ERR_HNDLR_NINSTALLED); s->h = NULL; s->en = 0; RET(OK);
}
int viEnableEvent(int vi, int ev, short mech, int ctx) {
  (void)ctx; pthread_mutex_lock(&mu); DEV(vi); if (ev != EVENT_SERVICE_REQ) RET(ERR_INV_EVENT); if (mech != 2) RET(ERR_INV_MECH);
  if (!s->h) RET(ERR_HNDLR_NINSTALLED); s->en = 1; d->mss = (stb(d) & 64) != 0; RET(OK);
}
int viDisableEvent(int vi, int ev, short mech) {
  (void)mech; pthread_mutex_lock(&mu); SES(vi); if (ev != EVENT_SERVICE_REQ) RET(ERR_INV_EVENT); s->en = 0; RET(OK);
}
