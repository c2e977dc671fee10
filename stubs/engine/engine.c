/* Stand-in for the native simulation engine (GallemexPCM.dll, a Windows library that can't be had
 * here), built as libGallemexPCM.so beside VBAdaptor.dll and ComIF.dll. It is NOT the credit
 * portfolio model: it computes plain figures from its input so that the callers' code can run.
 *
 * Reads <path><inName>.xml (an IOData document), writes <path><outName>.xml: the input carried
 * back plus per-asset Aout/AOstr, OutPortfolioProps, OutPortfolioStats and, for a simulation,
 * OutRiskMeasures, ForeclosedOutRiskMeasures, OutDefaultTiming, OutDistributionDefaultNum and
 * OutDistribution (FPCM_InterpolateResults: InterpPara).
 * - Default probability: cumulative by the asset's rating (FRat) from
 *   <this library's folder>/../staticdata/CSV/DEFAULT_PROBABILITIES_BASE.csv (a "/" header line
 *   naming the ratings after its first field, "@" comment lines, data lines: month, then each
 *   rating's cumulative default probability as a fraction, interpolated on the month). Only when
 *   that file is absent, or has no column for the rating, the formula "annual PD =
 *   0.0001 * exp(0.5 * notch)" (AAA = notch 0) stands in. SMEPDOneY, when given, sets the annual
 *   PD instead. PDMlt multiplies; the term runs from Para/EvalDateCDO to MatDate, shortened to
 *   the weighted average life by AoSch (month i, outstanding fraction v).
 * - Recovery: RREstimate, else by Seniority; times RRMlt; rating scenario recoveries are fixed
 *   fractions of it. Expected loss = PD over the life * (1 - recovery).
 * - Portfolio: NumTrials trials of independent defaults (seeded); default and loss rates by rating
 *   scenario are the quantiles at confidence 1 - PD(rating, portfolio WAL). Assets more than 365
 *   days delinquent (SMEDeld, SMEDel months) count as foreclosed and are reported apart.
 * - FPCM_* take every asset (the standard model runs all its types), FPCMPF_* those with "pf". CalculateStats runs
 *   no trials and writes no risk measures.
 * - Each run and statistics call stamps Para/TimeStamp with the local date and time it ran and
 *   Para/ModelVersion with this stand-in's own version (STANDIN_VERSION), not the model's.
 * - Progress: 0..98 over the trials, 99 before the statistics, 100 at the end; a 0 from the
 *   callback stops the trials, and the statistics and output are still written.
 * Numbers are written in the C locale, fixed-point; integers without decimals. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <libgen.h>
#include <locale.h>
#include <math.h>
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <libxml/parser.h>
#include <libxml/tree.h>

typedef int (*pcm_progress_cb)(int pct);
#define STANDIN_VERSION "engine stand-in 1.0"

static const char *SCALE[] = {"AAA", "AA+", "AA", "AA-", "A+", "A", "A-", "BBB+", "BBB", "BBB-",
    "BB+", "BB", "BB-", "B+", "B", "B-", "CCC+", "CCC", "CCC-", "CC+", "CC", "CC-", "C+", "C",
    "C-", "D"};
#define NSCALE 26
#define NROWS 17   /* rating scenario rows AAA..B-, CCC (the model's rating list), then MEAN */
#define NOTCH(r) ((r) < 16 ? (r) : (r) + 1)
#define NRR 7      /* rr3a rr2a rr1a rr3b rr2b rr1b rrbs */
static const double STRESS[NRR] = {0.60, 0.68, 0.76, 0.84, 0.92, 0.96, 1.0};
static const char *TYPES[] = {NULL, "corporate", "corpsme", "structured finance", "pf"};
static const char *GROUPS[] = {"PtflAll", "PtflCorp", "PtflCorpSME", "PtflABS", "PtflPF"};
static const char *ORDER[] = {"Ptfl", "Mapping", "Para", "ParaICS", "Correl", "OutRiskMeasures",
    "ForeclosedOutRiskMeasures", "OutDefaultTiming", "OutPortfolioProps", "OutPortfolioStats",
    "OutDistributionDefaultNum", "OutDistribution", "StructuralAnalysis", "InterpPara",
    "OutCashflowModel"};

typedef struct {
    xmlNodePtr asst;
    char aid[128], name[128], type[32], iid[128], ctry[64], ind[128], ocs[32], ze[32];
    double par, term, wal, pdm, pd1, pd10, pdw, rr[NRR], el, cum[64];
    int notch, ny, amort, fc;
} Asset;

/* default-probability table */
static int nrow, ncol;
static char lab[40][16];
static double mon[1000], tab[1000][40];

static void load_pd(void) {
    Dl_info di;
    char dir[4096], file[4200], line[4096];
    nrow = ncol = 0;
    if (!dladdr((void *)load_pd, &di) || !di.dli_fname) return;
    snprintf(dir, sizeof dir, "%s", di.dli_fname);
    snprintf(file, sizeof file, "%s/../staticdata/CSV/DEFAULT_PROBABILITIES_BASE.csv", dirname(dir));
    FILE *f = fopen(file, "r");
    if (!f) return;
    while (fgets(line, sizeof line, f)) {
        char *save, *t = strtok_r(line, ",\r\n", &save);
        if (!t || t[0] == '@') continue;
        if (t[0] == '/') {
            for (ncol = 0; ncol < 40 && (t = strtok_r(NULL, ",\r\n", &save)); ncol++) {
                while (*t == ' ') t++;
                snprintf(lab[ncol], sizeof lab[ncol], "%s", t);
                for (char *e = lab[ncol] + strlen(lab[ncol]); e > lab[ncol] && e[-1] == ' ';) *--e = 0;
            }
        } else if (nrow < 1000) {
            mon[nrow] = strtod(t, NULL);
            for (int c = 0; c < ncol; c++) tab[nrow][c] = (t = strtok_r(NULL, ",\r\n", &save)) ? strtod(t, NULL) : 0;
            nrow++;
        }
    }
    fclose(f);
}

/* cumulative default probability of a rating notch over y years, before PDMlt */
static double cumpd(int notch, double y) {
    if (notch >= NSCALE - 1) return 1;
    for (int c = 0; c < ncol && nrow > 0; c++) {
        if (strcasecmp(lab[c], SCALE[notch])) continue;
        double m = y * 12;
        if (m <= mon[0]) return mon[0] > 0 ? tab[0][c] * m / mon[0] : tab[0][c];
        for (int r = 1; r < nrow; r++)
            if (m <= mon[r]) return tab[r - 1][c] + (tab[r][c] - tab[r - 1][c]) * (m - mon[r - 1]) / (mon[r] - mon[r - 1]);
        return tab[nrow - 1][c];
    }
    return 1 - pow(1 - fmin(1, 0.0001 * exp(0.5 * notch)), y);
}

/* XML helpers: read <Tag v="..."/>, write attributes and children */
static xmlNodePtr kid(xmlNodePtr n, const char *name) {
    for (n = n ? n->children : NULL; n; n = n->next)
        if (n->type == XML_ELEMENT_NODE && !strcmp((const char *)n->name, name)) return n;
    return NULL;
}
static int sv(xmlNodePtr n, const char *name, char *buf, size_t sz) {
    xmlNodePtr k = kid(n, name);
    xmlChar *v = k ? xmlGetProp(k, BAD_CAST "v") : NULL;
    if (!v) return 0;
    snprintf(buf, sz, "%s", (const char *)v);
    xmlFree(v);
    return 1;
}
static double dv(xmlNodePtr n, const char *name, double d) {
    char b[64];
    return sv(n, name, b, sizeof b) ? strtod(b, NULL) : d;
}
static double years(xmlNodePtr n, const char *name, double d) {
    char b[64];
    int y, m, dd;
    if (!sv(n, name, b, sizeof b) || sscanf(b, "%d-%d-%d", &y, &m, &dd) != 3) return d;
    return y + (m - 1) / 12.0 + (dd - 1) / 365.25;
}
static const char *fx(double x, char *b) {
    snprintf(b, 48, "%.6f", x);
    char *e = b + strlen(b);
    while (e[-1] == '0') *--e = 0;
    if (e[-1] == '.') *--e = 0;
    return strcmp(b, "-0") ? b : "0";
}
static xmlNodePtr el(xmlNodePtr p, const char *name) { return xmlNewChild(p, NULL, BAD_CAST name, NULL); }
static void as(xmlNodePtr n, const char *a, const char *s) { xmlNewProp(n, BAD_CAST a, BAD_CAST s); }
static void an(xmlNodePtr n, const char *a, double x) { char b[48]; as(n, a, fx(x, b)); }
static void ai(xmlNodePtr n, const char *a, long i) { char b[32]; snprintf(b, sizeof b, "%ld", i); as(n, a, b); }
static void setv(xmlNodePtr p, const char *name, const char *s) { xmlNodePtr k = kid(p, name); xmlSetProp(k ? k : el(p, name), BAD_CAST "v", BAD_CAST s); }
static void pair(xmlNodePtr p, int i, double v) { xmlNodePtr n = el(p, "Pair"); ai(n, "i", i); an(n, "v", v); }
static void sis(xmlNodePtr p, const char *s, double v) { xmlNodePtr n = el(p, "SISPair"); as(n, "s", s); an(n, "v", v); }

static int rank(const xmlChar *name) {
    for (int i = 0; i < (int)(sizeof ORDER / sizeof *ORDER); i++)
        if (!strcmp((const char *)name, ORDER[i])) return i;
    return 99;
}
static void drop(xmlNodePtr p, const char *name) {
    xmlNodePtr k;
    while ((k = kid(p, name))) { xmlUnlinkNode(k); xmlFreeNode(k); }
}
/* a fresh top-level section, placed in IOData's declaration order */
static xmlNodePtr section(xmlNodePtr root, const char *name) {
    drop(root, name);
    xmlNodePtr s = xmlNewNode(NULL, BAD_CAST name);
    for (xmlNodePtr c = root->children; c; c = c->next)
        if (c->type == XML_ELEMENT_NODE && rank(c->name) > rank(s->name)) return xmlAddPrevSibling(c, s);
    return xmlAddChild(root, s);
}

static void read_asset(Asset *a, xmlNodePtr ain, double eval) {
    xmlNodePtr iss = kid(ain, "Issuer");
    char b[64], sen[64] = "";
    sv(ain, "AID", a->aid, sizeof a->aid);
    sv(ain, "AName", a->name, sizeof a->name);
    if (!sv(iss, "IID", a->iid, sizeof a->iid) && !sv(ain, "IID", a->iid, sizeof a->iid)) strcpy(a->iid, a->aid);
    if (!sv(iss, "Country", a->ctry, sizeof a->ctry)) sv(ain, "Country", a->ctry, sizeof a->ctry);
    if (!sv(iss, "CoIndustry", a->ind, sizeof a->ind) && !sv(ain, "CoIndustry", a->ind, sizeof a->ind) &&
        !sv(ain, "SMENace", a->ind, sizeof a->ind)) sv(ain, "ABSSubsector", a->ind, sizeof a->ind);
    if (!sv(ain, "OCUS", a->ocs, sizeof a->ocs)) sv(iss, "OCUS", a->ocs, sizeof a->ocs);
    sv(ain, "ABSZeroRat", a->ze, sizeof a->ze);
    a->par = dv(ain, "ParVal", 0);
    a->term = fmax(1 / 12.0, years(ain, "MatDate", eval + 1) - eval);
    a->wal = 0;
    double left = 1;
    for (xmlNodePtr p = kid(ain, "AoSch") ? kid(ain, "AoSch")->children : NULL; p; p = p->next) {
        xmlChar *i = xmlGetProp(p, BAD_CAST "i"), *v = xmlGetProp(p, BAD_CAST "v");
        if (i && v) {
            a->wal += (left - strtod((char *)v, NULL)) * fmin(a->term, strtod((char *)i, NULL) / 12);
            left = strtod((char *)v, NULL);
            a->amort = 1;
        }
        xmlFree(i); xmlFree(v);
    }
    a->wal = fmax(1 / 12.0, a->wal + left * a->term);
    /* default probability */
    double one = dv(ain, "SMEPDOneY", -1);
    a->notch = 14; /* B when the rating is missing or unknown */
    if (sv(ain, "FRat", b, sizeof b))
        for (int n = 0; n < NSCALE; n++) if (!strcasecmp(b, SCALE[n])) a->notch = n;
    if (one >= 0)
        for (int n = 0; n < NSCALE; n++)
            if (fabs(cumpd(n, 1) - one) < fabs(cumpd(a->notch, 1) - one)) a->notch = n;
    a->pdm = dv(ain, "PDMlt", 1);
#define APD(t) fmin(1, a->pdm * (one >= 0 ? 1 - pow(1 - one, (t)) : cumpd(a->notch, (t))))
    a->pd1 = APD(1);
    a->pd10 = APD(10);
    a->pdw = APD(a->wal);
    a->ny = (int)fmin(63, ceil(a->wal));
    for (int y = 0; y <= a->ny; y++) a->cum[y] = APD(fmin(y, a->wal));
    /* recovery */
    double rr = dv(ain, "RREstimate", -1);
    if (rr < 0) {
        sv(ain, "Seniority", sen, sizeof sen);
        rr = strcasestr(sen, "unsecured") ? 0.40 : strcasestr(sen, "secured") ? 0.60
           : strcasestr(sen, "sub") || strcasestr(sen, "junior") ? 0.15 : 0.40;
    }
    rr = fmax(0, fmin(1, rr * dv(ain, "RRMlt", 1)));
    for (int s = 0; s < NRR; s++) a->rr[s] = rr * STRESS[s];
    a->el = a->pdw * (1 - rr);
    double deld = dv(ain, "SMEDeld", -1);
    a->fc = (deld >= 0 ? deld : 30 * dv(ain, "SMEDel", 0)) > 365;
}

static void write_asset(Asset *a) {
    static const char *RRN[NRR] = {"rr3a", "rr2a", "rr1a", "rr3b", "rr2b", "rr1b", "rrbs"};
    xmlNodePtr o = xmlNewNode(NULL, BAD_CAST "Aout");
    char s[2048], b[13][48];
    as(o, "AID", a->aid); as(o, "AName", a->name); as(o, "AType", a->type);
    an(o, "el", a->el); as(o, "ind", a->ind); as(o, "ocs", a->ocs);
    an(o, "pd1y", a->pd1); an(o, "pd10y", a->pd10); an(o, "pdm", a->pdm); an(o, "pdwal", a->pdw);
    as(o, "ra", SCALE[a->notch]);
    for (int r = 0; r < NRR; r++) an(o, RRN[r], a->rr[r]);
    an(o, "wal", a->wal); as(o, "ze", a->ze);
    xmlAddChild(a->asst, o);
    /* AOstr: pvRmodel.vb GetSTRfromAssetOutput's order */
    snprintf(s, sizeof s, "%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#%s#", a->aid, a->type,
             fx(a->el, b[0]), a->ind, a->ocs, fx(a->pd10, b[1]), fx(a->pd1, b[2]), fx(a->pdm, b[3]),
             fx(a->pdw, b[4]), SCALE[a->notch], fx(a->rr[0], b[5]), fx(a->rr[1], b[6]), fx(a->rr[2], b[7]),
             fx(a->rr[3], b[8]), fx(a->rr[4], b[9]), fx(a->rr[5], b[10]), fx(a->rr[6], b[11]),
             fx(a->wal, b[12]), a->ze);
    xmlNewTextChild(a->asst, NULL, BAD_CAST "AOstr", BAD_CAST s);
}

/* totals of the group's par by a string key (sorted by key) */
typedef struct { const char *k; double v; } KV;
static int cmpkv(const void *x, const void *y) { return strcmp(((const KV *)x)->k, ((const KV *)y)->k); }
static int cmpv(const void *x, const void *y) { double d = ((const KV *)y)->v - ((const KV *)x)->v; return (d > 0) - (d < 0); }
static int cmpd(const void *x, const void *y) { double d = *(const double *)x - *(const double *)y; return (d > 0) - (d < 0); }
static int totals(Asset **g, int n, size_t off, KV *out) {
    int m = 0;
    for (int i = 0; i < n; i++) out[i] = (KV){(const char *)g[i] + off, g[i]->par};
    qsort(out, n, sizeof *out, cmpkv);
    for (int i = 0; i < n; i++)
        if (m && !strcmp(out[m - 1].k, out[i].k)) out[m - 1].v += out[i].v; else out[m++] = out[i];
    return m;
}
static void dist(xmlNodePtr p, const char *name, const char **labels, const double *v, int n, double tot) {
    xmlNodePtr d = el(p, name);
    for (int i = 0; i < n; i++) if (v[i] > 0) sis(d, labels[i], v[i] / tot);
}

static void group_stats(xmlNodePtr props, xmlNodePtr stats, int gi, Asset **g, int n) {
    static const char *WALL[] = {"0-1", "1-2", "2-3", "3-4", "4-5", "5-6", "6-7", "7-8", "8-9", "9-10", "10+"};
    static const char *RRL[] = {"0-10%", "10-20%", "20-30%", "30-40%", "40-50%", "50-60%", "60-70%", "70-80%", "80-90%", "90-100%"};
    static const char *AMOL[] = {"Bullet", "Amortising"};
    static const char *PDL[] = {"<0.1%", "0.1-0.5%", "0.5-1%", "1-2%", "2-5%", "5-10%", ">10%"};
    static const double PDE[] = {0.001, 0.005, 0.01, 0.02, 0.05, 0.1, 2};
    double N = 0, wam = 0, wal = 0, maxl = 0, war = 0, pd1 = 0, amo = 0, rr = 0, fc = 0, top10 = 0;
    double wd[11] = {0}, rd[10] = {0}, ad[2] = {0}, pd[7] = {0}, rat[NSCALE] = {0};
    KV *kv = malloc((n + 1) * sizeof *kv);
    for (int i = 0; i < n; i++) {
        Asset *a = g[i];
        N += a->par; wam += a->par * a->term * 12; wal += a->par * a->wal * 12; maxl = fmax(maxl, a->wal * 12);
        war += a->par * (a->notch + 1); pd1 += a->par * a->pd1; amo += a->amort * a->par;
        rr += a->par * a->rr[6]; fc += a->fc * a->par;
        wd[(int)fmin(10, a->wal)] += a->par; rd[(int)fmin(9, a->rr[6] * 10)] += a->par;
        ad[a->amort] += a->par; rat[a->notch] += a->par;
        int k = 0;
        while (a->pd1 >= PDE[k]) k++;
        pd[k] += a->par;
    }
    if (N <= 0) N = 1;
    xmlNodePtr p = el(props, GROUPS[gi]);
    an(p, "Notional", n ? N : 0);
    int no = totals(g, n, offsetof(Asset, iid), kv);
    qsort(kv, no, sizeof *kv, cmpv);
    for (int i = 0; i < no && i < 10; i++) top10 += kv[i].v;
    ai(p, "NumOblg", no); ai(p, "NumAssets", n);
    as(p, "PtflWARalpha", SCALE[(int)fmin(NSCALE - 1, fmax(0, floor(war / N + 0.5) - 1))]);
    an(p, "PftlWARnum", war / N); an(p, "WAM", wam / N); an(p, "WAL", wal / N); an(p, "MaxLife", maxl);
    an(p, "PCL", 0); an(p, "WAOneYrPD", pd1 / N); an(p, "AmortNotional", amo / N);
    an(p, "LargstOblgNotionalPrct", no ? kv[0].v / N : 0); an(p, "Largst10OblgNotionalPrct", top10 / N);
    xmlNodePtr s = el(stats, GROUPS[gi]);
    for (int f = 0; f < 2; f++) {   /* country, then industry */
        int m = totals(g, n, f ? offsetof(Asset, ind) : offsetof(Asset, ctry), kv);
        xmlNodePtr d = el(s, f ? "SubSectorDist" : "CountryDistrib");
        for (int i = 0; i < m; i++) sis(d, kv[i].k, kv[i].v / N);
        qsort(kv, m, sizeof *kv, cmpv);
        as(p, f ? "LargstIndustByNotional" : "LargstCountryByNotional", m ? kv[0].k : "");
        an(p, f ? "LargstIndustByPrct" : "LargstCountryByPrct", m ? kv[0].v / N : 0);
    }
    an(p, "CLOWARR", rr / N); an(p, "Foreclosed", fc / N);
    dist(s, "WALDist", WALL, wd, 11, N);
    dist(s, "BaseRRDist", RRL, rd, 10, N);
    dist(s, "AmoDist", AMOL, ad, 2, N);
    for (int i = 0; i < n; i++) kv[i] = (KV){g[i]->aid, g[i]->par};
    qsort(kv, n, sizeof *kv, cmpv);
    xmlNodePtr t = el(s, "TopOblgList");
    for (int i = 0; i < n && i < 20; i++) sis(t, kv[i].k, kv[i].v);
    if (gi == 0 || gi == 2) dist(s, "PDDist", PDL, pd, 7, N);
    if (gi != 2) dist(s, "RatDist", SCALE, rat, NSCALE, N);
    free(kv);
}

static double quant(const double *sorted, int n, double ci) {
    return n ? sorted[(int)fmin(n - 1, fmax(0, floor(ci * n)))] : 0;
}
static void hist(xmlNodePtr p, const double *x, int stride, int n) {
    int cnt[101] = {0}, top = 0;
    for (int t = 0; t < n; t++) {
        int b = (int)fmin(100, fmax(0, floor(x[(long)t * stride] * 100 + 1e-9)));
        cnt[b]++;
        if (b > top) top = b;
    }
    for (int b = 0; n && b <= top; b++) pair(p, b, (double)cnt[b] / n);
}

static uint64_t rs;
static double rnd(void) { rs ^= rs >> 12; rs ^= rs << 25; rs ^= rs >> 27; return ((rs * 2685821657736338717ULL) >> 11) * (1.0 / 9007199254740992.0); }

/* per-asset outputs, portfolio properties and stats; with sim, the trials and risk measures */
static void compute(xmlNodePtr root, pcm_progress_cb cb, int sim, int pf) {
    xmlNodePtr ptfl = kid(root, "Ptfl"), para = kid(root, "Para");
    double eval = years(para, "EvalDateCDO", 1970 + time(NULL) / 31557600.0);
    int T = (int)dv(para, "NumTrials", 10000), n = 0, na = 0;
    if (T <= 0) T = 10000;
    if (para) {
        char ts[32];
        time_t now = time(NULL);
        strftime(ts, sizeof ts, "%Y-%m-%d %H:%M:%S", localtime(&now));
        setv(para, "TimeStamp", ts);
        setv(para, "ModelVersion", STANDIN_VERSION);
    }
    load_pd();
    for (xmlNodePtr c = ptfl ? ptfl->children : NULL; c; c = c->next) na += !strcmp((const char *)c->name, "Asst");
    Asset *A = calloc(na + 1, sizeof *A), **g = calloc(na + 1, sizeof *g);
    for (xmlNodePtr c = ptfl ? ptfl->children : NULL; c; c = c->next) {
        Asset *a = memset(&A[n], 0, sizeof *A);
        if (strcmp((const char *)c->name, "Asst") || !kid(c, "Ain")) continue;
        sv(kid(c, "Ain"), "AType", a->type, sizeof a->type);
        for (char *q = a->type; *q; q++) *q = (char)tolower((unsigned char)*q);
        if (pf && strcmp(a->type, "pf")) continue;
        a->asst = c;
        drop(c, "Aout"); drop(c, "AOstr");
        read_asset(a, kid(c, "Ain"), eval);
        write_asset(a);
        n++;
    }
    /* trials */
    double Np = 0, Nf = 0, wal = 0, lf[NRR] = {0}, tim[65] = {0}, tsum = 0;
    for (int i = 0; i < n; i++) {
        if (A[i].fc) { Nf += A[i].par; for (int s = 0; s < NRR; s++) lf[s] += A[i].par * (1 - A[i].rr[s]); }
        else { Np += A[i].par; wal += A[i].par * A[i].wal; }
    }
    wal = Np > 0 ? wal / Np : 1;
    double *dr = sim ? calloc(T, sizeof *dr) : NULL, *lr = sim ? calloc((long)T * NRR, sizeof *lr) : NULL;
    int *nd = sim ? calloc(n + 1, sizeof *nd) : NULL, done = 0, last = -1;
    rs = 0x9E3779B97F4A7C15ULL;
    for (int t = 0; sim && t < T; t++, done++) {
        int pct = (int)(99.0 * t / T), k = 0;
        if (pct != last && (last = pct, cb && !cb(pct))) break;
        double D = 0, L[NRR] = {0};
        for (int i = 0; i < n; i++) {
            Asset *a = &A[i];
            double u = rnd(), y = 1;
            if (a->fc || u >= a->pdw) continue;
            D += a->par; k++;
            for (int s = 0; s < NRR; s++) L[s] += a->par * (1 - a->rr[s]);
            while (y < a->ny && a->cum[(int)y] <= u) y++;
            tim[(int)y] += a->par; tsum += a->par;
        }
        nd[k]++;
        dr[t] = Np > 0 ? D / Np : 0;
        for (int s = 0; s < NRR; s++) lr[(long)t * NRR + s] = Np > 0 ? L[s] / Np : 0;
    }
    if (cb) cb(99);
    /* portfolio properties and stats */
    xmlNodePtr props = section(root, "OutPortfolioProps"), stats = section(root, "OutPortfolioStats");
    for (int gi = 0; gi < 5; gi++) {
        int m = 0;
        for (int i = 0; i < n; i++) if (!gi || !strcmp(A[i].type, TYPES[gi])) g[m++] = &A[i];
        if (!gi || m) group_stats(props, stats, gi, g, m);
    }
    static const char *RISK[] = {"OutRiskMeasures", "ForeclosedOutRiskMeasures", "OutDefaultTiming",
                                 "OutDistributionDefaultNum", "OutDistribution"};
    for (int i = 0; !sim && i < 5; i++) drop(root, RISK[i]);
    if (sim) {
        double *srt = malloc(((long)done + 1) * sizeof *srt), mean[NRR + 1] = {0}, q[NRR + 1][NROWS];
        for (int s = 0; s <= NRR; s++) {   /* s = NRR: default rate */
            for (int t = 0; t < done; t++) srt[t] = s == NRR ? dr[t] : lr[(long)t * NRR + s];
            for (int t = 0; t < done; t++) mean[s] += srt[t] / done;
            qsort(srt, done, sizeof *srt, cmpd);
            for (int r = 0; r < NROWS; r++) q[s][r] = quant(srt, done, 1 - cumpd(NOTCH(r), wal));
        }
        for (int f = 0; f < 2; f++) {
            xmlNodePtr rm = section(root, RISK[f]);
            for (int r = 0; r <= NROWS; r++) {
                int s = r == NROWS ? NRR - 1 : r ? (int)fmin(5, (r + 2) / 3) : 0;
                double rdr = f ? (Nf > 0) : r == NROWS ? mean[NRR] : q[NRR][r];
                double rlr = f ? (Nf > 0 ? lf[s] / Nf : 0) : r == NROWS ? mean[s] : q[s][r];
                xmlNodePtr o = el(rm, "RatScenOut");
                an(o, "CI", r == NROWS ? 0 : 1 - cumpd(NOTCH(r), wal)); an(o, "RDR", rdr);
                an(o, "RLR", rlr); an(o, "RRR", rdr > 0 ? 1 - rlr / rdr : 0);
                as(o, "Rat", r == NROWS ? "MEAN" : SCALE[NOTCH(r)]);
            }
            an(el(rm, "Notional"), "v", f ? Nf : Np);
        }
        xmlNodePtr d = section(root, "OutDefaultTiming");
        for (int y = 1; tsum > 0 && y < 64; y++) pair(d, y, tim[y] / tsum);
        d = section(root, "OutDistributionDefaultNum");
        int top = 0;
        for (int k = 0; k <= n; k++) if (nd[k]) top = k;
        for (int k = 0; done && k <= top; k++) pair(d, k, (double)nd[k] / done);
        d = section(root, "OutDistribution");
        hist(el(d, "DefaultNotional"), dr, 1, done);
        static const char *LN[] = {"LossAAA", "LossAA", "LossA", "LossBBB"};
        for (int s = 0; s < 4; s++) hist(el(d, LN[s]), lr + s, NRR, done);
        free(srt);
    }
    free(dr); free(lr); free(nd); free(A); free(g);
    if (cb) cb(100);
}

/* reads <path><in>.xml, computes, writes <path><out>.xml; 0 when the input can't be read */
static int run(char **path, char **in, char **out, pcm_progress_cb cb, int mode, int pf,
               const double *warfs, int nf, const double *warrs, int nr) {
    char dir[4096] = "", file[8300];
    int ok = 0;
    locale_t c = newlocale(LC_ALL_MASK, "C", (locale_t)0), old = uselocale(c);
    for (const char *s = path && *path ? *path : ""; *s && strlen(dir) < sizeof dir - 2; s++) {
        size_t l = strlen(dir);   /* backslashes (doubled or not) become one slash */
        if ((*s == '\\' || *s == '/') && l && dir[l - 1] == '/') continue;
        dir[l] = *s == '\\' ? '/' : *s; dir[l + 1] = 0;
    }
    snprintf(file, sizeof file, "%s%s.xml", dir, in && *in ? *in : "");
    xmlDocPtr doc = xmlReadFile(file, NULL, XML_PARSE_NOBLANKS | XML_PARSE_NONET | XML_PARSE_NOERROR | XML_PARSE_NOWARNING);
    xmlNodePtr root = doc ? xmlDocGetRootElement(doc) : NULL;
    if (root && !strcmp((const char *)root->name, "IOData")) {
        if (mode >= 0) compute(root, cb, mode, pf);
        if (warfs || warrs) {
            xmlNodePtr ip = section(root, "InterpPara"), w = el(ip, "WARFs");
            for (int i = 0; i < nf; i++) pair(w, i, warfs[i]);
            w = el(ip, "WARRs");
            for (int i = 0; i < nr; i++) pair(w, i, warrs[i]);
        }
        snprintf(file, sizeof file, "%s%s.xml", dir, out && *out ? *out : "");
        ok = xmlSaveFormatFileEnc(file, doc, "utf-8", 1) >= 0;
    }
    xmlFreeDoc(doc);
    uselocale(old);
    freelocale(c);
    return ok;
}

int FPCM_RunSimulation(char **p, char **i, char **o, pcm_progress_cb cb) { return run(p, i, o, cb, 1, 0, NULL, 0, NULL, 0); }
void FPCM_CalculateStats(char **p, char **i, char **o, pcm_progress_cb cb) { run(p, i, o, cb, 0, 0, NULL, 0, NULL, 0); }
void FPCMPF_RunSimulation(char **p, char **i, char **o, pcm_progress_cb cb) { run(p, i, o, cb, 1, 1, NULL, 0, NULL, 0); }
void FPCMPF_CalculateStats(char **p, char **i, char **o, pcm_progress_cb cb) { run(p, i, o, cb, 0, 1, NULL, 0, NULL, 0); }
int FPCM_InterpolateResults(char **p, char **i, char **o, int runModelFlag, const double *warfs, int warfNum,
                            const double *warrs, int warrNum, pcm_progress_cb cb) {
    static const double none = 0;
    return run(p, i, o, cb, runModelFlag ? 1 : -1, 0, warfs ? warfs : &none, warfNum, warrs ? warrs : &none, warrNum);
}
