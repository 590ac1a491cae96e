/*
 * Stand-in for the native neural-network engine libraries ("CSW DLLs\64-Bit\<network>.dll")
 * that clsNDCSWNetwork / clsNDCSWNetwork_Double load with LoadLibraryEx and bind by
 * GetProcAddress. The Makefile places one copy of this library under each network file name.
 *
 * It exports the functions the program calls plus the few more that MapFunctions needs to see
 * before it ranks the library as a learning engine (marked "probed only"). Signatures follow the
 * VB delegates in clsNDCSWNetwork.vb (Cdecl; Boolean = 4-byte int, String = char*, ByRef = pointer,
 * Double() = double*). Return code 0 is success.
 *
 * The network: a feed-forward net with the hidden layers the caller sizes (tanh units; none gives
 * a linear model), the output transfer function the caller sets, an optional tapped delay line on
 * the inputs (taps of axon 1; that makes the network dynamic, and the rows are taken as one series
 * in order; the other axons' taps and samples per exemplar are only kept), per-channel min/max normalisation
 * computed from the training data, trained with momentum gradient descent (online or batch, step
 * size per layer) or, for the other learning rules, batch RProp. When a hidden-layer beta is set
 * (PNN) it is a kernel (GRNN) network that keeps its training exemplars. Cost is the mean squared
 * error on normalised data; the best weights are kept by training or cross-validation cost. No GPU.
 */
#define _GNU_SOURCE
#include <stdlib.h>
#include <string.h>
#include <stdio.h>
#include <math.h>
#include <float.h>
#include <locale.h>

#define EXPORT __attribute__((visibility("default")))
#define MAXL 8                 /* hidden layers */
#define RC_OK 0
#define RC_FAIL 1
#define RC_NOT_AVAILABLE 3

enum { TF_AXON = 1, TF_BIAS, TF_LINEAR, TF_SIGMOID, TF_TANH, TF_LINSIGMOID, TF_LINTANH };
enum { GD_STEP = 1, GD_MOMENTUM = 2, GD_RPROP = 7 };

typedef int (*epoch_cb)(void *network);

typedef struct {
    int type;                               /* 0 recall, 1 learning, 2 super */
    int nIn, nOut, nHidden, hid[MAXL];
    int taps[MAXL + 1];                     /* by axon number, 1-based */
    int tf, gd, update, logistic;
    double step[MAXL + 2], mom[MAXL + 2];   /* by layer number, 1-based */
    double inLo, inHi, outLo, outHi;        /* normalisation target ranges */
    int outRangeSet;
    double beta;                            /* > 0: kernel network */
    int saveBest, saveBestForTraining, cvEnabled, useString, spe;
    char bestPath[1024];
    unsigned long long rng;
    epoch_cb cb;
    /* model */
    int built, nInEff, nW;
    double *inS, *inO, *outS, *outO;        /* normalised = raw * S + O */
    double *w, *best, *dw, *g, *g1, *rstep;
    int haveBest;
    int nEx; double *exX, *exY;             /* kernel exemplars (normalised) */
    double *bestExX, *bestExY; int bestNEx;
    /* statistics */
    int epochs, bestEpoch;
    double bestCost, curCost, curCV;
    /* recall delay line */
    double *hist; int histFill;
} Net;

/* ---------- helpers ---------- */

static double rnd(Net *n)
{
    n->rng ^= n->rng << 13; n->rng ^= n->rng >> 7; n->rng ^= n->rng << 17;
    return (double)(n->rng >> 11) / 9007199254740992.0;
}

static int ntaps(const Net *n) { return n->taps[1] > 1 ? n->taps[1] : 1; }

static int layer_in(const Net *n, int l) { return l == 0 ? n->nInEff : n->hid[l - 1]; }
static int layer_out(const Net *n, int l) { return l == n->nHidden ? n->nOut : n->hid[l]; }

static void free_model(Net *n)
{
    free(n->inS); free(n->inO); free(n->outS); free(n->outO);
    free(n->w); free(n->best); free(n->dw); free(n->g); free(n->g1); free(n->rstep);
    free(n->exX); free(n->exY); free(n->bestExX); free(n->bestExY); free(n->hist);
    n->inS = n->inO = n->outS = n->outO = n->w = n->best = n->dw = n->g = n->g1 = n->rstep = NULL;
    n->exX = n->exY = n->bestExX = n->bestExY = n->hist = NULL;
    n->built = 0; n->nEx = n->bestNEx = 0; n->haveBest = 0;
}

static void reset_stats(Net *n)
{
    n->epochs = 0; n->bestEpoch = 0; n->bestCost = DBL_MAX; n->curCost = n->curCV = 0;
    n->haveBest = 0; n->histFill = 0;
}

static void randomize(Net *n)
{
    int l, o, i, k = 0;
    for (l = 0; l <= n->nHidden; l++) {
        int ni = layer_in(n, l), no = layer_out(n, l);
        double r = 1.0 / sqrt((double)ni + 1.0);
        for (o = 0; o < no; o++)
            for (i = 0; i <= ni; i++) n->w[k++] = (2.0 * rnd(n) - 1.0) * r;
    }
    memset(n->dw, 0, sizeof(double) * n->nW);
}

/* Allocates the model for the current topology (weights random, normalisation identity). */
static int build(Net *n)
{
    int l, i;
    if (n->built) return RC_OK;
    if (n->nIn <= 0 || n->nOut <= 0) return RC_FAIL;
    free_model(n);
    n->nInEff = n->nIn * ntaps(n);
    n->nW = 0;
    for (l = 0; l <= n->nHidden; l++) n->nW += layer_out(n, l) * (layer_in(n, l) + 1);
    n->inS = malloc(sizeof(double) * n->nIn); n->inO = calloc(n->nIn, sizeof(double));
    n->outS = malloc(sizeof(double) * n->nOut); n->outO = calloc(n->nOut, sizeof(double));
    n->w = calloc(n->nW, sizeof(double)); n->best = calloc(n->nW, sizeof(double));
    n->dw = calloc(n->nW, sizeof(double)); n->g = calloc(n->nW, sizeof(double));
    n->g1 = calloc(n->nW, sizeof(double)); n->rstep = calloc(n->nW, sizeof(double));
    n->hist = calloc(n->nInEff, sizeof(double));
    for (i = 0; i < n->nIn; i++) n->inS[i] = 1;
    for (i = 0; i < n->nOut; i++) n->outS[i] = 1;
    randomize(n);
    reset_stats(n);
    n->built = 1;
    return RC_OK;
}

static void out_range(const Net *n, double *lo, double *hi)
{
    if (n->outRangeSet) { *lo = n->outLo; *hi = n->outHi; return; }
    switch (n->tf) {
    case TF_SIGMOID: case TF_LINSIGMOID: *lo = 0.1; *hi = 0.9; break;
    case TF_TANH: case TF_LINTANH: *lo = -0.9; *hi = 0.9; break;
    default: *lo = -1; *hi = 1;
    }
}

static void fit_channels(const double *data, int rows, int cols, double lo, double hi, double *S, double *O)
{
    int c, r;
    for (c = 0; c < cols; c++) {
        double mn = DBL_MAX, mx = -DBL_MAX;
        for (r = 0; r < rows; r++) {
            double v = data[c + r * cols];
            if (v < mn) mn = v;
            if (v > mx) mx = v;
        }
        if (rows == 0) { mn = 0; mx = 0; }
        if (mx > mn) { S[c] = (hi - lo) / (mx - mn); O[c] = lo - mn * S[c]; }
        else { S[c] = 1; O[c] = (lo + hi) / 2 - mn; }
    }
}

/* One exemplar of network input from a raw row; the delay line keeps the older rows. */
static void push_input(Net *n, const double *raw, double *hist, int *fill, double *x)
{
    int t = ntaps(n), i;
    double cur[n->nIn];
    for (i = 0; i < n->nIn; i++) cur[i] = raw[i] * n->inS[i] + n->inO[i];
    if (*fill == 0)                                    /* start: the first row fills every tap */
        for (i = 0; i < t; i++) memcpy(hist + i * n->nIn, cur, sizeof cur);
    else {
        memmove(hist + n->nIn, hist, sizeof(double) * n->nIn * (t - 1));
        memcpy(hist, cur, sizeof cur);
    }
    *fill = 1;
    memcpy(x, hist, sizeof(double) * n->nInEff);
}

/* Normalised input windows for a whole data set, in order. */
static double *windows(Net *n, const double *raw, int rows)
{
    double *X = malloc(sizeof(double) * n->nInEff * (rows ? rows : 1));
    double *h = calloc(n->nInEff, sizeof(double));
    int fill = 0, r;
    for (r = 0; r < rows; r++) push_input(n, raw + r * n->nIn, h, &fill, X + r * n->nInEff);
    free(h);
    return X;
}

static double *norm_targets(const Net *n, const double *raw, int rows)
{
    double *Y = malloc(sizeof(double) * n->nOut * (rows ? rows : 1));
    int r, o;
    for (r = 0; r < rows; r++)
        for (o = 0; o < n->nOut; o++) Y[o + r * n->nOut] = raw[o + r * n->nOut] * n->outS[o] + n->outO[o];
    return Y;
}

static double act_out(int tf, double z)
{
    switch (tf) {
    case TF_SIGMOID: return 1.0 / (1.0 + exp(-z));
    case TF_TANH: return tanh(z);
    case TF_LINSIGMOID: return z < 0 ? 0 : (z > 1 ? 1 : z);
    case TF_LINTANH: return z < -1 ? -1 : (z > 1 ? 1 : z);
    default: return z;
    }
}

static double dact_out(int tf, double y)
{
    switch (tf) {
    case TF_SIGMOID: return y * (1 - y);
    case TF_TANH: return 1 - y * y;
    case TF_LINSIGMOID: return (y > 0 && y < 1) ? 1 : 0.01;
    case TF_LINTANH: return (y > -1 && y < 1) ? 1 : 0.01;
    default: return 1;
    }
}

/* Forward pass of weights W; a holds every layer's outputs, a[0..nInEff) is the input. */
static void forward(const Net *n, const double *W, const double *x, double *a)
{
    int l, o, i, k = 0, off = 0;
    memcpy(a, x, sizeof(double) * n->nInEff);
    for (l = 0; l <= n->nHidden; l++) {
        int ni = layer_in(n, l), no = layer_out(n, l);
        const double *in = a + off;
        double *out = a + off + ni;
        for (o = 0; o < no; o++) {
            double z = W[k + ni];
            for (i = 0; i < ni; i++) z += W[k + i] * in[i];
            k += ni + 1;
            out[o] = (l == n->nHidden) ? act_out(n->tf, z) : tanh(z);
        }
        off += ni;
    }
}

static int acts_size(const Net *n)
{
    int l, s = n->nInEff;
    for (l = 0; l <= n->nHidden; l++) s += layer_out(n, l);
    return s;
}

static const double *out_of(const Net *n, const double *a) { return a + acts_size(n) - n->nOut; }

/* Kernel (GRNN) recall over the stored exemplars, skipping index 'skip'. */
static void kernel_recall(const Net *n, const double *X, const double *Y, int nEx, const double *x, int skip, double *y)
{
    int e, i, o, nearest = -1;
    double sum = 0, dmin = DBL_MAX;
    for (o = 0; o < n->nOut; o++) y[o] = 0;
    for (e = 0; e < nEx; e++) {
        double d = 0, k;
        if (e == skip) continue;
        for (i = 0; i < n->nInEff; i++) { double t = x[i] - X[e * n->nInEff + i]; d += t * t; }
        if (d < dmin) { dmin = d; nearest = e; }
        k = exp(-n->beta * d);
        sum += k;
        for (o = 0; o < n->nOut; o++) y[o] += k * Y[e * n->nOut + o];
    }
    if (sum > 1e-300) for (o = 0; o < n->nOut; o++) y[o] /= sum;
    else if (nearest >= 0) for (o = 0; o < n->nOut; o++) y[o] = Y[nearest * n->nOut + o];
}

/* Mean squared error (normalised units) of weights W on a data set. */
static double cost_of(const Net *n, const double *W, const double *X, const double *Y, int rows, int leaveOneOut)
{
    double s = 0, a[acts_size(n)], y[n->nOut];
    int r, o;
    if (rows <= 0) return 0;
    for (r = 0; r < rows; r++) {
        const double *out;
        if (n->beta > 0) { kernel_recall(n, n->exX, n->exY, n->nEx, X + r * n->nInEff, leaveOneOut ? r : -1, y); out = y; }
        else { forward(n, W, X + r * n->nInEff, a); out = out_of(n, a); }
        for (o = 0; o < n->nOut; o++) { double d = out[o] - Y[r * n->nOut + o]; s += d * d; }
    }
    return s / ((double)rows * n->nOut);
}

/* Adds the gradient of one exemplar's squared error to G. */
static void backprop(const Net *n, const double *x, const double *t, double *G)
{
    int L = n->nHidden, sz = acts_size(n), l, o, i;
    double a[sz], d[sz];
    int off[MAXL + 2], woff[MAXL + 2];
    forward(n, n->w, x, a);
    off[0] = 0; woff[0] = 0;
    for (l = 0; l <= L; l++) {
        off[l + 1] = off[l] + layer_in(n, l);
        woff[l + 1] = woff[l] + layer_out(n, l) * (layer_in(n, l) + 1);
    }
    /* output deltas; sigmoid output in logistic regression mode uses cross-entropy */
    for (o = 0; o < n->nOut; o++) {
        double y = a[off[L + 1] + o], e = y - t[o];
        d[off[L + 1] + o] = (n->logistic && n->tf == TF_SIGMOID) ? e : e * dact_out(n->tf, y);
    }
    for (l = L; l >= 0; l--) {
        int ni = layer_in(n, l), no = layer_out(n, l);
        const double *in = a + off[l], *dl = d + off[l + 1];
        const double *W = n->w + woff[l];
        double *Gl = G + woff[l];
        for (o = 0; o < no; o++) {
            for (i = 0; i < ni; i++) Gl[o * (ni + 1) + i] += dl[o] * in[i];
            Gl[o * (ni + 1) + ni] += dl[o];
        }
        if (l > 0)
            for (i = 0; i < ni; i++) {
                double s = 0;
                for (o = 0; o < no; o++) s += W[o * (ni + 1) + i] * dl[o];
                d[off[l] + i] = s * (1 - in[i] * in[i]);
            }
    }
}

/* Weights of layer l (numbered from 1 for the step size and momentum) are updated together. */
static void momentum_update(Net *n, const double *G, double scale)
{
    int l, k = 0, end = 0;
    for (l = 0; l <= n->nHidden; l++) {
        double step = n->step[l + 1] * scale, mom = n->mom[l + 1];
        end += layer_out(n, l) * (layer_in(n, l) + 1);
        for (; k < end; k++) {
            n->dw[k] = step * G[k] + mom * n->dw[k];
            n->w[k] -= n->dw[k];
        }
    }
}

static void rprop_update(Net *n)
{
    int k;
    for (k = 0; k < n->nW; k++) {
        double p = n->g[k] * n->g1[k];
        if (n->rstep[k] == 0) n->rstep[k] = 0.05;
        if (p > 0) n->rstep[k] = fmin(n->rstep[k] * 1.2, 50.0);
        else if (p < 0) { n->rstep[k] = fmax(n->rstep[k] * 0.5, 1e-6); n->g[k] = 0; }
        if (n->g[k] > 0) n->w[k] -= n->rstep[k];
        else if (n->g[k] < 0) n->w[k] += n->rstep[k];
        n->g1[k] = n->g[k];
    }
}

/* ---------- weights strings ---------- */

typedef struct { char *s; size_t len, cap; } Buf;

static void put(Buf *b, double v, int isInt)
{
    char tmp[40];
    int k = isInt ? snprintf(tmp, sizeof tmp, " %d", (int)v) : snprintf(tmp, sizeof tmp, " %.17g", v);
    if (b->len + k + 1 > b->cap) { b->cap = (b->len + k + 1) * 2; b->s = realloc(b->s, b->cap); }
    memcpy(b->s + b->len, tmp, k + 1);
    b->len += k;
}

/* "CSWSTANDIN1 nIn nOut taps nHidden hid.. tf logistic beta inS/inO.. outS/outO.. (nW w.. | nEx X.. Y..)" */
static char *weights_string(Net *n, int useBest)
{
    Buf b = { NULL, 0, 0 };
    int i;
    locale_t c = newlocale(LC_NUMERIC_MASK, "C", (locale_t)0), old = uselocale(c);
    const double *W = (useBest && n->haveBest) ? n->best : n->w;
    const double *X = (useBest && n->haveBest) ? n->bestExX : n->exX;
    const double *Y = (useBest && n->haveBest) ? n->bestExY : n->exY;
    int nEx = (useBest && n->haveBest) ? n->bestNEx : n->nEx;
    b.cap = 64; b.s = malloc(b.cap); strcpy(b.s, "CSWSTANDIN1"); b.len = strlen(b.s);
    put(&b, n->nIn, 1); put(&b, n->nOut, 1); put(&b, ntaps(n), 1); put(&b, n->nHidden, 1);
    for (i = 0; i < n->nHidden; i++) put(&b, n->hid[i], 1);
    put(&b, n->tf, 1); put(&b, n->logistic, 1); put(&b, n->beta, 0);
    for (i = 0; i < n->nIn; i++) { put(&b, n->inS[i], 0); put(&b, n->inO[i], 0); }
    for (i = 0; i < n->nOut; i++) { put(&b, n->outS[i], 0); put(&b, n->outO[i], 0); }
    if (n->beta > 0) {
        put(&b, nEx, 1);
        for (i = 0; i < nEx * n->nInEff; i++) put(&b, X[i], 0);
        for (i = 0; i < nEx * n->nOut; i++) put(&b, Y[i], 0);
    } else {
        put(&b, n->nW, 1);
        for (i = 0; i < n->nW; i++) put(&b, W[i], 0);
    }
    uselocale(old); freelocale(c);
    return b.s;
}

static int load_string(Net *n, const char *s)
{
    Net t;
    char *end;
    int i, ok = 1, count;
    locale_t c;
    if (s == NULL || strncmp(s, "CSWSTANDIN1", 11) != 0) return RC_FAIL;
    c = newlocale(LC_NUMERIC_MASK, "C", (locale_t)0);
    s += 11;
#define NUM(v) do { v = strtod_l(s, &end, c); if (end == s) ok = 0; s = end; } while (0)
    memset(&t, 0, sizeof t);
    double v;
    NUM(v); t.nIn = (int)v; NUM(v); t.nOut = (int)v; NUM(v); t.taps[1] = (int)v; NUM(v); t.nHidden = (int)v;
    if (!ok || t.nIn <= 0 || t.nOut <= 0 || t.taps[1] < 1 || t.nHidden < 0 || t.nHidden > MAXL) { freelocale(c); return RC_FAIL; }
    for (i = 0; i < t.nHidden; i++) { NUM(v); t.hid[i] = (int)v; if (t.hid[i] <= 0) ok = 0; }
    NUM(v); t.tf = (int)v; NUM(v); t.logistic = (int)v; NUM(t.beta);
    if (!ok) { freelocale(c); return RC_FAIL; }
    /* take the topology, then fill the model */
    n->nIn = t.nIn; n->nOut = t.nOut; n->taps[1] = t.taps[1]; n->nHidden = t.nHidden;
    memcpy(n->hid, t.hid, sizeof t.hid);
    n->tf = t.tf; n->logistic = t.logistic; n->beta = t.beta;
    n->built = 0;
    if (build(n) != RC_OK) { freelocale(c); return RC_FAIL; }
    for (i = 0; i < n->nIn; i++) { NUM(n->inS[i]); NUM(n->inO[i]); }
    for (i = 0; i < n->nOut; i++) { NUM(n->outS[i]); NUM(n->outO[i]); }
    NUM(v); count = (int)v;
    if (n->beta > 0) {
        if (count < 0) ok = 0;
        if (ok) {
            n->nEx = count;
            n->exX = malloc(sizeof(double) * (count * n->nInEff + 1));
            n->exY = malloc(sizeof(double) * (count * n->nOut + 1));
            for (i = 0; ok && i < count * n->nInEff; i++) NUM(n->exX[i]);
            for (i = 0; ok && i < count * n->nOut; i++) NUM(n->exY[i]);
        }
    } else {
        if (count != n->nW) ok = 0;
        for (i = 0; ok && i < n->nW; i++) NUM(n->w[i]);
    }
#undef NUM
    freelocale(c);
    if (!ok) { n->built = 0; return RC_FAIL; }
    memcpy(n->best, n->w, sizeof(double) * n->nW);
    n->histFill = 0;
    return RC_OK;
}

static int give_string(char *s, char *buf, int bufLen, int *len)
{
    int l = (int)strlen(s), rc = RC_OK;
    if (len) *len = l;
    if (buf && bufLen > l) memcpy(buf, s, l + 1);
    else { if (buf && bufLen > 0) buf[0] = 0; rc = RC_FAIL; }
    free(s);
    return rc;
}

/* ---------- exported: creation ---------- */

#define NET(p) Net *n = (Net *)(p); if (n == NULL) return RC_FAIL

EXPORT int getVersionNumber(int *version) { *version = 500; return RC_OK; }

EXPORT int createNetwork(void **network, int networkType, const char *password)
{
    Net *n;
    int l;
    (void)password;
    if (networkType < 0 || networkType > 2) return 1;            /* invalid network type */
    n = calloc(1, sizeof(Net));
    n->type = networkType;
    n->tf = TF_BIAS; n->gd = GD_MOMENTUM; n->update = 1;
    for (l = 0; l < MAXL + 2; l++) { n->step[l] = 0.1; n->mom[l] = 0.7; }
    n->inLo = -1; n->inHi = 1; n->saveBest = 1; n->spe = 1;
    n->rng = 0x9E3779B97F4A7C15ULL;
    reset_stats(n);
    *network = n;
    return RC_OK;
}

EXPORT int destroyNetwork(void *network) { NET(network); free_model(n); free(n); return RC_OK; }

EXPORT int getInputOutputInfo(void *network, int *numInputs, int *numOutputs)
{
    NET(network); *numInputs = n->nIn; *numOutputs = n->nOut; return RC_OK;
}

/* ---------- exported: topology and settings ---------- */

#define TOPOLOGY_CHANGED(n) do { (n)->built = 0; } while (0)

EXPORT int setNumberOfInputs(void *network, int v) { NET(network); if (v <= 0) return RC_FAIL; n->nIn = v; TOPOLOGY_CHANGED(n); return RC_OK; }
EXPORT int setNumberOfOutputs(void *network, int v) { NET(network); if (v <= 0) return RC_FAIL; n->nOut = v; TOPOLOGY_CHANGED(n); return RC_OK; }

EXPORT int setNumberOfHiddenLayerPEs(void *network, int layer, int v)
{
    NET(network);
    if (layer < 1 || layer > MAXL || v <= 0) return RC_FAIL;
    n->hid[layer - 1] = v;
    if (layer > n->nHidden) {
        int l;
        for (l = n->nHidden; l < layer - 1; l++) if (n->hid[l] <= 0) n->hid[l] = v;
        n->nHidden = layer;
    }
    TOPOLOGY_CHANGED(n);
    return RC_OK;
}

EXPORT int setNumberOfTDNNAxonTaps(void *network, int axon, int v)
{
    NET(network); if (axon < 1 || axon > MAXL || v < 1) return RC_FAIL;
    n->taps[axon] = v; TOPOLOGY_CHANGED(n); return RC_OK;
}

EXPORT int isDynamicNetwork(void *network, double *dynamicNetwork) { NET(network); *dynamicNetwork = ntaps(n) > 1 ? 1.0 : 0.0; return RC_OK; }
EXPORT int getSamplesPerExemplar(void *network, int *v) { NET(network); *v = n->spe; return RC_OK; }
EXPORT int setSamplesPerExemplar(void *network, int v) { NET(network); if (v < 1) return RC_FAIL; n->spe = v; return RC_OK; }

EXPORT int setOutputLayerTransferFunction(void *network, int tf)
{
    NET(network); if (tf < TF_AXON || tf > TF_LINTANH) return RC_FAIL; n->tf = tf; return RC_OK;
}

EXPORT int setGradientDescentMethod(void *network, int m) { NET(network); if (m < 1 || m > 7) return RC_FAIL; n->gd = m; return RC_OK; }
EXPORT int setUpdateMethod(void *network, int m) { NET(network); if (m < 0 || m > 2) return RC_FAIL; n->update = m; return RC_OK; }

EXPORT int setStepSize(void *network, int layer, double v)
{
    NET(network); if (layer < 1 || layer > MAXL + 1 || v < 0) return RC_FAIL; n->step[layer] = v; return RC_OK;
}

EXPORT int setMomentum(void *network, int layer, double v)
{
    NET(network); if (layer < 1 || layer > MAXL + 1 || v < 0 || v >= 1) return RC_FAIL; n->mom[layer] = v; return RC_OK;
}

EXPORT int setHiddenLayerBeta(void *network, int layer, double beta)
{
    NET(network); if (layer != 1 || beta <= 0) return RC_FAIL; n->beta = beta; TOPOLOGY_CHANGED(n); return RC_OK;
}

EXPORT int setLogisticRegressionMode(void *network, int on) { NET(network); n->logistic = on != 0; return RC_OK; }
EXPORT int setInputNormMin(void *network, double v) { NET(network); n->inLo = v; return RC_OK; }
EXPORT int setInputNormMax(void *network, double v) { NET(network); n->inHi = v; return RC_OK; }
EXPORT int setOutputNormMin(void *network, double v) { NET(network); n->outLo = v; n->outRangeSet = 1; return RC_OK; }
EXPORT int setOutputNormMax(void *network, double v) { NET(network); n->outHi = v; n->outRangeSet = 1; return RC_OK; }
EXPORT int setUseStringForWeights(void *network, int on) { NET(network); n->useString = on != 0; return RC_OK; }
EXPORT int seedRandom(void *network, unsigned int seed)
{
    NET(network);
    n->rng = 0x9E3779B97F4A7C15ULL ^ ((unsigned long long)seed * 0xD1B54A32D192ED03ULL);
    if (n->rng == 0) n->rng = 1;
    if (n->built) randomize(n);
    return RC_OK;
}

EXPORT int setSaveBestWeightsEnabled(void *network, int on) { NET(network); n->saveBest = on != 0; return RC_OK; }
EXPORT int setSaveBestWeightsForTraining(void *network, int on) { NET(network); n->saveBestForTraining = on != 0; return RC_OK; }
EXPORT int setCrossValidationEnabled(void *network, int on) { NET(network); n->cvEnabled = on != 0; return RC_OK; }
EXPORT int getCrossValidationEnabled(void *network, int *on) { NET(network); *on = n->cvEnabled; return RC_OK; }
EXPORT int setOnEpochEndedFunctionPointer(void *network, epoch_cb cb) { NET(network); n->cb = cb; return RC_OK; }

/* ---------- exported: GPU (none here) ---------- */

EXPORT int getGPUDeviceCount(void *network, int *count) { NET(network); *count = 0; return RC_OK; }
EXPORT int getMultiCPURunAllowed(void *network, int *allowed) { NET(network); *allowed = 0; return RC_OK; }
EXPORT int setGPUEnabled(void *network, int on) { NET(network); return on ? RC_NOT_AVAILABLE : RC_OK; }
EXPORT int setGPUDoublePrecision(void *network, int on) { NET(network); (void)on; return RC_OK; }
EXPORT int setGPUDeviceMap(void *network, int nDevices, int d1, int d2, int d3, int d4)
{
    NET(network); (void)d1; (void)d2; (void)d3; (void)d4; return nDevices > 0 ? RC_NOT_AVAILABLE : RC_OK;
}
EXPORT int getGPUMemInfo(void *network, int *freeMemory, int *totalMemory) { NET(network); *freeMemory = 0; *totalMemory = 0; return RC_NOT_AVAILABLE; }
EXPORT int getGPUMemoryAvailable(void *network, int matrixSize, int outputCount, int precision, int *available)
{
    NET(network); (void)matrixSize; (void)outputCount; (void)precision; *available = 0; return RC_OK;
}
EXPORT int getGPUPlatformName(void *network, int index, char *buf, int bufLen, int *len)
{
    NET(network); (void)index; *len = 0; if (buf && bufLen > 0) buf[0] = 0; return RC_NOT_AVAILABLE;
}

/* ---------- exported: training ---------- */

EXPORT int train(void *network, int epochs, int exemplars, double *inputData, double *desiredData,
                 int cvExemplars, double *cvInputData, double *cvDesiredData)
{
    double lo, hi, *X, *Y, *CX = NULL, *CY = NULL;
    int e, r, useCV;
    NET(network);
    if (n->type < 1) return 2;                                    /* recall-only network */
    if (epochs < 0 || exemplars <= 0 || inputData == NULL || desiredData == NULL) return RC_FAIL;
    if (build(n) != RC_OK) return RC_FAIL;
    /* normalisation from the training data */
    fit_channels(inputData, exemplars, n->nIn, n->inLo, n->inHi, n->inS, n->inO);
    out_range(n, &lo, &hi);
    fit_channels(desiredData, exemplars, n->nOut, lo, hi, n->outS, n->outO);
    X = windows(n, inputData, exemplars);
    Y = norm_targets(n, desiredData, exemplars);
    useCV = n->cvEnabled && cvExemplars > 0 && cvInputData && cvDesiredData;
    if (useCV) { CX = windows(n, cvInputData, cvExemplars); CY = norm_targets(n, cvDesiredData, cvExemplars); }
    if (n->beta > 0) {                                             /* kernel network keeps the exemplars */
        free(n->exX); free(n->exY);
        n->exX = X; n->exY = Y; n->nEx = exemplars;
    }
    for (e = 0; e < epochs; e++) {
        double crit;
        if (n->beta <= 0) {
            if (n->gd == GD_MOMENTUM || n->gd == GD_STEP) {
                if (n->update == 0) {                              /* online */
                    for (r = 0; r < exemplars; r++) {
                        memset(n->g, 0, sizeof(double) * n->nW);
                        backprop(n, X + r * n->nInEff, Y + r * n->nOut, n->g);
                        momentum_update(n, n->g, 1.0);
                    }
                } else {                                           /* batch (and custom) */
                    memset(n->g, 0, sizeof(double) * n->nW);
                    for (r = 0; r < exemplars; r++) backprop(n, X + r * n->nInEff, Y + r * n->nOut, n->g);
                    momentum_update(n, n->g, 1.0 / exemplars);
                }
            } else {                                               /* RProp for the other rules */
                memset(n->g, 0, sizeof(double) * n->nW);
                for (r = 0; r < exemplars; r++) backprop(n, X + r * n->nInEff, Y + r * n->nOut, n->g);
                rprop_update(n);
            }
        }
        n->curCost = cost_of(n, n->w, X, Y, exemplars, n->beta > 0);
        n->curCV = useCV ? cost_of(n, n->w, CX, CY, cvExemplars, 0) : 0;
        n->epochs++;
        crit = (useCV && !n->saveBestForTraining) ? n->curCV : n->curCost;
        if (crit < n->bestCost) {
            n->bestCost = crit; n->bestEpoch = n->epochs;
            if (n->saveBest) {
                memcpy(n->best, n->w, sizeof(double) * n->nW);
                if (n->beta > 0) {
                    free(n->bestExX); free(n->bestExY);
                    n->bestExX = malloc(sizeof(double) * (n->nEx * n->nInEff + 1));
                    n->bestExY = malloc(sizeof(double) * (n->nEx * n->nOut + 1));
                    memcpy(n->bestExX, n->exX, sizeof(double) * n->nEx * n->nInEff);
                    memcpy(n->bestExY, n->exY, sizeof(double) * n->nEx * n->nOut);
                    n->bestNEx = n->nEx;
                }
                n->haveBest = 1;
            }
        }
        if (n->cb && n->cb(n) != 0) break;
    }
    if (n->beta <= 0) { free(X); free(Y); }
    free(CX); free(CY);
    n->histFill = 0;
    return RC_OK;
}

EXPORT int getNumberOfEpochsTrained(void *network, int *v) { NET(network); *v = n->epochs; return RC_OK; }
EXPORT int getEpochOfBestCost(void *network, int *v) { NET(network); *v = n->bestEpoch; return RC_OK; }
EXPORT int getCurrentCost(void *network, double *v) { NET(network); *v = n->curCost; return RC_OK; }
EXPORT int getCurrentCrossValidationCost(void *network, double *v) { NET(network); *v = n->curCV; return RC_OK; }
EXPORT int getBestCost(void *network, double *v) { NET(network); *v = n->bestCost; return RC_OK; }
EXPORT int setBestCost(void *network, double v) { NET(network); n->bestCost = v; return RC_OK; }

/* ---------- exported: weights ---------- */

EXPORT int getBestWeightsString(void *network, char *buf, int bufLen, int *len)
{
    NET(network);
    if (build(n) != RC_OK) { *len = 0; return RC_FAIL; }
    return give_string(weights_string(n, n->saveBest), buf, bufLen, len);
}

EXPORT int loadWeightsFromString(void *network, const char *s) { NET(network); return load_string(n, s); }

/* ---------- exported: recall and sensitivity ---------- */

EXPORT int getResponse(void *network, int exemplars, double *inputData, double *outputData)
{
    int r, o;
    NET(network);
    if (build(n) != RC_OK || exemplars < 0) return RC_FAIL;
    {
        double x[n->nInEff], a[acts_size(n)], y[n->nOut];
        for (r = 0; r < exemplars; r++) {
            const double *out;
            push_input(n, inputData + r * n->nIn, n->hist, &n->histFill, x);
            if (n->beta > 0) { kernel_recall(n, n->exX, n->exY, n->nEx, x, -1, y); out = y; }
            else { forward(n, n->w, x, a); out = out_of(n, a); }
            for (o = 0; o < n->nOut; o++) outputData[r * n->nOut + o] = (out[o] - n->outO[o]) / n->outS[o];
        }
    }
    return RC_OK;
}

/* Mean absolute change of each output (raw units) when one input moves by +-dither of its
 * normalised range around each exemplar; result index input + output * nIn. */
EXPORT int getSensitivityByVal(void *network, int exemplars, double *inputData, double *sensitivityData, double dither)
{
    int r, i, o, t, T;
    double *X, span;
    NET(network);
    if (build(n) != RC_OK || exemplars <= 0) return RC_FAIL;
    T = ntaps(n);
    span = (n->inHi - n->inLo) * (dither > 0 ? dither : 0.1);
    X = windows(n, inputData, exemplars);
    memset(sensitivityData, 0, sizeof(double) * n->nIn * n->nOut);
    {
        double x[n->nInEff], a[acts_size(n)], yp[n->nOut], ym[n->nOut];
        for (r = 0; r < exemplars; r++)
            for (i = 0; i < n->nIn; i++) {
                int s;
                for (s = 0; s < 2; s++) {
                    double *y = s ? ym : yp;
                    memcpy(x, X + r * n->nInEff, sizeof x);
                    for (t = 0; t < T; t++) x[t * n->nIn + i] += s ? -span : span;
                    if (n->beta > 0) kernel_recall(n, n->exX, n->exY, n->nEx, x, -1, y);
                    else { forward(n, n->w, x, a); memcpy(y, out_of(n, a), sizeof yp); }
                }
                for (o = 0; o < n->nOut; o++)
                    sensitivityData[i + o * n->nIn] += fabs(yp[o] - ym[o]) / n->outS[o] / exemplars;
            }
    }
    free(X);
    return RC_OK;
}

/* ---------- probed only: MapFunctions needs these before it ranks the engine as learning ---------- */

EXPORT int getSensitivity(void *network, int exemplars, double *inputData, double **sensitivityData, double dither)
{
    if (sensitivityData == NULL) return RC_FAIL;
    return getSensitivityByVal(network, exemplars, inputData, *sensitivityData, dither);
}

EXPORT int saveWeights(void *network, const char *path)
{
    FILE *f;
    char *s;
    NET(network);
    if (build(n) != RC_OK || path == NULL || (f = fopen(path, "w")) == NULL) return RC_FAIL;
    s = weights_string(n, 0);
    fputs(s, f); free(s);
    return fclose(f) == 0 ? RC_OK : RC_FAIL;
}

EXPORT int loadWeights(void *network, const char *path)
{
    FILE *f;
    long len;
    char *s;
    int rc;
    NET(network);
    if (path == NULL || (f = fopen(path, "r")) == NULL) return RC_FAIL;
    fseek(f, 0, SEEK_END); len = ftell(f); fseek(f, 0, SEEK_SET);
    s = calloc(len + 1, 1);
    rc = fread(s, 1, len, f) == (size_t)len ? load_string(n, s) : RC_FAIL;
    free(s); fclose(f);
    return rc;
}

EXPORT int randomizeWeights(void *network) { NET(network); if (build(n) != RC_OK) return RC_FAIL; randomize(n); return RC_OK; }
EXPORT int resetNetwork(void *network) { NET(network); if (build(n) != RC_OK) return RC_FAIL; randomize(n); reset_stats(n); return RC_OK; }
EXPORT int getSaveBestWeightsEnabled(void *network, int *on) { NET(network); *on = n->saveBest; return RC_OK; }
EXPORT int getSaveBestWeightsForTraining(void *network, int *on) { NET(network); *on = n->saveBestForTraining; return RC_OK; }
EXPORT int setBestWeightsPathName(void *network, const char *path)
{
    NET(network); snprintf(n->bestPath, sizeof n->bestPath, "%s", path ? path : ""); return RC_OK;
}
EXPORT int getBestWeightsPathName(void *network, char **path, int bufLen, int *len)
{
    NET(network);
    (void)path; (void)bufLen;
    *len = (int)strlen(n->bestPath);
    return RC_OK;
}
