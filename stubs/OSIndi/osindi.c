/*
 * osindi.c - stand-in for the missing native OSIndi.dll, written for this project.
 *
 * 084_GartaRa (modMain.vb) declares 26 routines from OSIndi.dll with VB `Declare`.
 * This file implements them from their callers in CIndicatorLib*.vb and the plug-ins that
 * use those wrappers. It is built into libOSIndi.so; GartaRa's .dll.config maps
 * "OSIndi.dll" to it under Mono (see OSIndi.targets).
 *
 * Calling convention, as VB's Declare marshals under Mono:
 *   ByRef x As Single   -> float *   (the wrapper passes array(lStartRec), so index 0 here
 *                                     is record lStartRec of the caller's array)
 *   ByRef x As Integer  -> int32_t *
 *   ByVal Integer       -> int32_t, ByVal Single -> float
 *   Return As Integer   -> int32_t; the wrappers turn it into a Boolean (0 = False).
 * Every array holds lNumRec elements from the passed element on; nothing before it is read.
 *
 * Conventions (those of the managed indicators in CIndicatorLib*.vb):
 *   - FLT_FLOOR (-3.402823466E+38) marks "no value", in inputs and in outputs.
 *   - Records before an indicator's first full window are written as FLT_FLOOR.
 *   - Moving averages seed on the first valid input; their first period-1 outputs are
 *     FLT_FLOOR. Leading FLT_FLOOR inputs (an indicator's own warm-up) are skipped, so an
 *     average of an indicator starts where that indicator starts.
 */

#include <math.h>
#include <stdint.h>
#include <stdlib.h>

#if defined(_WIN32)
#define EXPORT __declspec(dllexport)
#else
#define EXPORT __attribute__((visibility("default")))
#endif

#define FLT_FLOOR (-3.402823466e+38f)

typedef int32_t i32;

/* A value counts when it is a real number, not the FLT_FLOOR marker (nor its negation). */
static int valid(float x) { return x > -1.0e30f && x < 1.0e30f; }

static int first_valid(const float *x, i32 n)
{
    i32 i = 0;
    while (i < n && !valid(x[i])) i++;
    return i;
}

/* Exponential average, k = 2 / (p + 1), seeded with the first valid input; an invalid input
 * after the start keeps the previous average. e[i] is NAN before the first valid input.
 * Returns the index of the first valid input (n if none). */
static i32 ema_d(const double *x, i32 n, i32 p, double *e)
{
    double k = 2.0 / (p + 1.0), prev = NAN;
    i32 s = n;
    for (i32 i = 0; i < n; i++) {
        if (isnan(prev)) {
            if (!isnan(x[i])) { prev = x[i]; s = i; }
        } else if (!isnan(x[i])) {
            prev += k * (x[i] - prev);
        }
        e[i] = prev;
    }
    return s;
}

static double *to_d(const float *x, i32 n)
{
    double *d = malloc(sizeof(double) * (n > 0 ? n : 1));
    for (i32 i = 0; i < n; i++) d[i] = valid(x[i]) ? x[i] : NAN;
    return d;
}

static double highest(const float *x, i32 from, i32 to)
{
    double m = x[from];
    for (i32 j = from + 1; j <= to; j++) if (x[j] > m) m = x[j];
    return m;
}

static double lowest(const float *x, i32 from, i32 to)
{
    double m = x[from];
    for (i32 j = from + 1; j <= to; j++) if (x[j] < m) m = x[j];
    return m;
}

/* Close location value times volume: ((C - L) - (H - C)) / (H - L) * V, 0 for a flat bar. */
static double clv_vol(float h, float l, float c, float v)
{
    double r = (double)h - l;
    return r == 0 ? 0.0 : (((double)c - l) - ((double)h - c)) / r * v;
}

/* ---------------------------------------------------------------- moving averages */

/* Simple moving average. out[i] = mean of x[i-p+1..i]; FLT_FLOOR until the window is full of
 * valid values. */
EXPORT i32 indSimpleMovAvg(float *x, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double sum = 0;
    i32 bad = 0;
    i32 s = first_valid(x, n);
    for (i32 i = 0; i < n; i++) {
        if (valid(x[i])) sum += x[i]; else bad++;
        if (i - p >= 0) { if (valid(x[i - p])) sum -= x[i - p]; else bad--; }
        out[i] = (i >= s + p - 1 && bad == 0) ? (float)(sum / p) : FLT_FLOOR;
    }
    return 1;
}

/* Exponential moving average (see ema_d); the first p-1 records from the first valid input
 * are FLT_FLOOR. */
EXPORT i32 indExpMovAvg(float *x, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double *d = to_d(x, n), *e = malloc(sizeof(double) * n);
    i32 s = ema_d(d, n, p, e);
    for (i32 i = 0; i < n; i++)
        out[i] = (i >= s + p - 1 && !isnan(e[i])) ? (float)e[i] : FLT_FLOOR;
    free(d); free(e);
    return 1;
}

/* Linearly weighted moving average, weights 1..p with the newest bar weighted p. */
EXPORT i32 indWeightedMovAvg(float *x, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double wsum = p * (p + 1) / 2.0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < p - 1) continue;
        double acc = 0;
        int ok = 1;
        for (i32 j = 0; j < p && ok; j++) {
            float v = x[i - j];
            if (!valid(v)) ok = 0; else acc += (double)(p - j) * v;
        }
        if (ok) out[i] = (float)(acc / wsum);
    }
    return 1;
}

/* MACD line: EMA(p1) - EMA(p2) of the data, FLT_FLOOR for the first max(p1,p2)-1 records. */
EXPORT i32 indMacd(float *x, i32 p1, i32 p2, float *out, i32 n)
{
    if (n <= 0 || p1 < 1 || p2 < 1) return 0;
    double *d = to_d(x, n), *e1 = malloc(sizeof(double) * n), *e2 = malloc(sizeof(double) * n);
    i32 s = ema_d(d, n, p1, e1);
    ema_d(d, n, p2, e2);
    i32 pm = p1 > p2 ? p1 : p2;
    for (i32 i = 0; i < n; i++)
        out[i] = (i >= s + pm - 1 && !isnan(e1[i])) ? (float)(e1[i] - e2[i]) : FLT_FLOOR;
    free(d); free(e1); free(e2);
    return 1;
}

/* TRIX: one-bar percent change of the triple exponential average of the data.
 * trix[i] = 100 * (E3[i] - E3[i-1]) / E3[i-1]. mom != 0 gives TRIX momentum, the change of
 * TRIX from the previous bar. The first p-1 records are FLT_FLOOR (at least 1 for TRIX, 2 for
 * the momentum). */
static i32 trix_core(float *x, i32 p, float *out, i32 n, int mom)
{
    if (n <= 0 || p < 1) return 0;
    double *d = to_d(x, n), *a = malloc(sizeof(double) * n), *b = malloc(sizeof(double) * n);
    i32 s = ema_d(d, n, p, a);
    ema_d(a, n, p, b);
    ema_d(b, n, p, a);                    /* a = E3 */
    for (i32 i = 0; i < n; i++) {         /* b = TRIX, NAN where undefined */
        b[i] = NAN;
        if (i > s && !isnan(a[i - 1]) && a[i - 1] != 0)
            b[i] = 100.0 * (a[i] - a[i - 1]) / a[i - 1];
    }
    i32 lead = p - 1;
    if (lead < (mom ? 2 : 1)) lead = mom ? 2 : 1;
    for (i32 i = 0; i < n; i++) {
        double v = mom ? (i > 0 ? b[i] - b[i - 1] : NAN) : b[i];
        out[i] = (i >= s + lead && !isnan(v)) ? (float)v : FLT_FLOOR;
    }
    free(d); free(a); free(b);
    return 1;
}

EXPORT i32 indTrix(float *x, i32 p, float *out, i32 n) { return trix_core(x, p, out, n, 0); }

EXPORT i32 indTrixMomentum(float *x, i32 p, float *out, i32 n) { return trix_core(x, p, out, n, 1); }

/* ---------------------------------------------------------------- price oscillators */

/* Momentum centred on 100: 100 * C[i] / C[i-p]; FLT_FLOOR for the first p records. */
EXPORT i32 indMomentum(float *c, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    for (i32 i = 0; i < n; i++)
        out[i] = (i >= p && c[i - p] != 0) ? (float)(100.0 * c[i] / c[i - p]) : FLT_FLOOR;
    return 1;
}

/* Price rate of change in percent: 100 * (C[i] - C[i-p]) / C[i-p]; FLT_FLOOR for the first
 * p records. */
EXPORT i32 indPriceRateOfChange(float *c, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    for (i32 i = 0; i < n; i++)
        out[i] = (i >= p && c[i - p] != 0)
                     ? (float)(100.0 * ((double)c[i] - c[i - p]) / c[i - p]) : FLT_FLOOR;
    return 1;
}

/* Wilder's RSI: average gain and loss seeded with the plain mean of the first p changes, then
 * avg = (avg * (p-1) + x) / p. First value at record p; 0..p-1 are FLT_FLOOR. */
EXPORT i32 indRelStrengthIndex(float *c, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double g = 0, l = 0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i == 0) continue;
        double ch = (double)c[i] - c[i - 1];
        double up = ch > 0 ? ch : 0, dn = ch < 0 ? -ch : 0;
        if (i <= p) {
            g += up; l += dn;
            if (i < p) continue;
            g /= p; l /= p;
        } else {
            g = (g * (p - 1) + up) / p;
            l = (l * (p - 1) + dn) / p;
        }
        out[i] = (float)(l == 0 ? (g == 0 ? 50.0 : 100.0) : 100.0 - 100.0 / (1.0 + g / l));
    }
    return 1;
}

/* Commodity Channel Index: TP = (H+L+C)/3, CCI = (TP - SMA(TP,p)) / (0.015 * mean deviation of
 * TP from that SMA over the same p bars); 0 when the deviation is 0. First p-1 are FLT_FLOOR. */
EXPORT i32 indCci(float *h, float *l, float *c, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double *tp = malloc(sizeof(double) * n);
    for (i32 i = 0; i < n; i++) tp[i] = ((double)h[i] + l[i] + c[i]) / 3.0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < p - 1) continue;
        double m = 0, md = 0;
        for (i32 j = i - p + 1; j <= i; j++) m += tp[j];
        m /= p;
        for (i32 j = i - p + 1; j <= i; j++) md += fabs(tp[j] - m);
        md /= p;
        out[i] = md == 0 ? 0.0f : (float)((tp[i] - m) / (0.015 * md));
    }
    free(tp);
    return 1;
}

/* The vendor's own CCI variant; its own formula is not known here, so it is the standard CCI
 * on the same scale, which is what its one caller (088 CSystemNSP31) plots and trades on. */
EXPORT i32 indCciDalriza(float *h, float *l, float *c, i32 p, float *out, i32 n)
{
    return indCci(h, l, c, p, out, n);
}

/* Stochastics. Raw %K = 100 * (C - LL) / (HH - LL) over kp bars (50 for a flat window),
 * %K = SMA(raw %K, ks) (the slowing), %D = SMA(%K, dp). Records before each line's first full
 * window are FLT_FLOOR. */
EXPORT i32 indStochastic(float *h, float *l, float *c, i32 kp, i32 ks, i32 dp,
                         float *pk, float *pd, i32 n)
{
    if (n <= 0 || kp < 1 || ks < 1 || dp < 1) return 0;
    double *raw = malloc(sizeof(double) * n), *k = malloc(sizeof(double) * n);
    for (i32 i = 0; i < n; i++) {
        raw[i] = k[i] = NAN;
        if (i >= kp - 1) {
            double hh = highest(h, i - kp + 1, i), ll = lowest(l, i - kp + 1, i);
            raw[i] = hh == ll ? 50.0 : 100.0 * (c[i] - ll) / (hh - ll);
        }
        if (i >= kp - 1 + ks - 1) {
            double s = 0;
            for (i32 j = i - ks + 1; j <= i; j++) s += raw[j];
            k[i] = s / ks;
        }
        pk[i] = isnan(k[i]) ? FLT_FLOOR : (float)k[i];
        pd[i] = FLT_FLOOR;
        if (i >= kp - 1 + ks - 1 + dp - 1) {
            double s = 0;
            for (i32 j = i - dp + 1; j <= i; j++) s += k[j];
            pd[i] = (float)(s / dp);
        }
    }
    free(raw); free(k);
    return 1;
}

/* Williams %R as a positive 0..100 value, 100 * (HH - C) / (HH - LL) over p bars (50 for a
 * flat window). The VB wrapper (indWillR) negates every output to the usual -100..0, so the
 * warm-up marker is written as -FLT_FLOOR and arrives as FLT_FLOOR after the negation. */
EXPORT i32 indWILLR(float *h, float *l, float *c, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    for (i32 i = 0; i < n; i++) {
        if (i < p - 1) { out[i] = -FLT_FLOOR; continue; }
        double hh = highest(h, i - p + 1, i), ll = lowest(l, i - p + 1, i);
        out[i] = hh == ll ? 50.0f : (float)(100.0 * (hh - c[i]) / (hh - ll));
    }
    return 1;
}

/* Standard error of the least-squares line over p bars: sqrt(sum of squared residuals /
 * (p - 2)); 0 for p <= 2. First p-1 are FLT_FLOOR. */
EXPORT i32 indStdErrReg(float *y, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < p - 1) continue;
        if (p <= 2) { out[i] = 0; continue; }
        double sx = 0, sy = 0, sxx = 0, sxy = 0, syy = 0;
        for (i32 j = 0; j < p; j++) {
            double xv = j, yv = y[i - p + 1 + j];
            sx += xv; sy += yv; sxx += xv * xv; sxy += xv * yv; syy += yv * yv;
        }
        double cxx = sxx - sx * sx / p, cxy = sxy - sx * sy / p, cyy = syy - sy * sy / p;
        double sse = cyy - (cxx != 0 ? cxy * cxy / cxx : 0);
        if (sse < 0) sse = 0;
        out[i] = (float)sqrt(sse / (p - 2));
    }
    return 1;
}

/* Wilder's directional movement. From record 1: TR, +DM, -DM; their Wilder sums start with the
 * plain sum of records 1..p and go on as S = S - S/p + x. +DI/-DI = 100 * S(DM) / S(TR) from
 * record p; DX = 100 * |+DI - -DI| / (+DI + -DI); ADX = mean of the first p DX values (record
 * 2p-1), then (ADX * (p-1) + DX) / p; ADXR = (ADX + ADX p-1 records earlier) / 2 from record
 * 3p-2. Earlier records are FLT_FLOOR. Output order as declared: ADX, +DI, -DI, ADXR. */
EXPORT i32 indADX(float *h, float *l, float *c, i32 p, float *adx, float *pdi, float *mdi,
                  float *adxr, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double str = 0, sp = 0, sm = 0, a = 0, dxsum = 0;
    double *ad = malloc(sizeof(double) * n);
    for (i32 i = 0; i < n; i++) {
        adx[i] = pdi[i] = mdi[i] = adxr[i] = FLT_FLOOR;
        ad[i] = NAN;
        if (i == 0) continue;
        double hl = (double)h[i] - l[i], hc = fabs((double)h[i] - c[i - 1]),
               lc = fabs((double)l[i] - c[i - 1]);
        double tr = hl > hc ? hl : hc;
        if (lc > tr) tr = lc;
        double up = (double)h[i] - h[i - 1], dn = (double)l[i - 1] - l[i];
        double dmp = (up > dn && up > 0) ? up : 0, dmm = (dn > up && dn > 0) ? dn : 0;
        if (i <= p) {
            str += tr; sp += dmp; sm += dmm;
            if (i < p) continue;
        } else {
            str += tr - str / p; sp += dmp - sp / p; sm += dmm - sm / p;
        }
        double dp_ = str == 0 ? 0 : 100.0 * sp / str, dm_ = str == 0 ? 0 : 100.0 * sm / str;
        double dx = (dp_ + dm_) == 0 ? 0 : 100.0 * fabs(dp_ - dm_) / (dp_ + dm_);
        pdi[i] = (float)dp_;
        mdi[i] = (float)dm_;
        if (i < 2 * p - 1) { dxsum += dx; continue; }
        if (i == 2 * p - 1) a = (dxsum + dx) / p;
        else a = (a * (p - 1) + dx) / p;
        ad[i] = a;
        adx[i] = (float)a;
        if (i - (p - 1) >= 0 && !isnan(ad[i - (p - 1)]))
            adxr[i] = (float)((a + ad[i - (p - 1)]) / 2.0);
    }
    free(ad);
    return 1;
}

/* Elder-ray: bull power = High - EMA, bear power = Low - EMA (the EMA is computed by the VB
 * wrapper); FLT_FLOOR where the EMA has no value. */
EXPORT i32 indBullPower(float *h, float *ema, float *out, i32 n)
{
    if (n <= 0) return 0;
    for (i32 i = 0; i < n; i++)
        out[i] = valid(ema[i]) && valid(h[i]) ? h[i] - ema[i] : FLT_FLOOR;
    return 1;
}

EXPORT i32 indBearPower(float *l, float *ema, float *out, i32 n)
{
    if (n <= 0) return 0;
    for (i32 i = 0; i < n; i++)
        out[i] = valid(ema[i]) && valid(l[i]) ? l[i] - ema[i] : FLT_FLOOR;
    return 1;
}

/* ---------------------------------------------------------------- volume */

/* Accumulation/distribution line: running sum of ((C-L)-(H-C))/(H-L) * V from record 0. */
EXPORT i32 indAccumDist(float *h, float *l, float *c, float *v, float *out, i32 n)
{
    if (n <= 0) return 0;
    double ad = 0;
    for (i32 i = 0; i < n; i++) {
        ad += clv_vol(h[i], l[i], c[i], v[i]);
        out[i] = (float)ad;
    }
    return 1;
}

/* Chaikin oscillator: EMA(3) - EMA(10) of the accumulation/distribution line; the first 9
 * records are FLT_FLOOR. */
EXPORT i32 indChaikinOsc(float *h, float *l, float *c, float *v, float *out, i32 n)
{
    if (n <= 0) return 0;
    double *ad = malloc(sizeof(double) * n), *e3 = malloc(sizeof(double) * n),
           *e10 = malloc(sizeof(double) * n), acc = 0;
    for (i32 i = 0; i < n; i++) { acc += clv_vol(h[i], l[i], c[i], v[i]); ad[i] = acc; }
    ema_d(ad, n, 3, e3);
    ema_d(ad, n, 10, e10);
    for (i32 i = 0; i < n; i++) out[i] = i >= 9 ? (float)(e3[i] - e10[i]) : FLT_FLOOR;
    free(ad); free(e3); free(e10);
    return 1;
}

/* On-balance volume from 0 at record 0: + volume on an up close, - volume on a down close. */
EXPORT i32 indOnBalanceVol(float *c, float *v, float *out, i32 n)
{
    if (n <= 0) return 0;
    double obv = 0;
    out[0] = 0;
    for (i32 i = 1; i < n; i++) {
        if (c[i] > c[i - 1]) obv += v[i];
        else if (c[i] < c[i - 1]) obv -= v[i];
        out[i] = (float)obv;
    }
    return 1;
}

/* Negative / positive volume index, classic form from 1000 at record 0: on a bar whose volume
 * fell (NVI) or rose (PVI) the index moves by the close's percent change, otherwise it is
 * carried. (The managed indNegVolumeIndex/indPosVolumeIndex are a different, additive form.) */
static i32 vol_index(float *c, float *v, float *out, i32 n, int neg)
{
    if (n <= 0) return 0;
    double x = 1000.0;
    out[0] = (float)x;
    for (i32 i = 1; i < n; i++) {
        int move = neg ? v[i] < v[i - 1] : v[i] > v[i - 1];
        if (move && c[i - 1] != 0) x *= 1.0 + ((double)c[i] - c[i - 1]) / c[i - 1];
        out[i] = (float)x;
    }
    return 1;
}

EXPORT i32 indNegVolIndex(float *c, float *v, float *out, i32 n) { return vol_index(c, v, out, n, 1); }

EXPORT i32 indPosVolIndex(float *c, float *v, float *out, i32 n) { return vol_index(c, v, out, n, 0); }

/* Money flow index: TP = (H+L+C)/3, money flow TP*V counted positive when TP rose and
 * negative when it fell; MFI = 100 - 100 / (1 + positive / negative) over p bars (100 when
 * nothing fell, 50 when nothing moved). First value at record p. */
EXPORT i32 indMoneyFlowIndex(float *h, float *l, float *c, float *v, i32 p, float *out, i32 n)
{
    if (n <= 0 || p < 1) return 0;
    double *tp = malloc(sizeof(double) * n);
    for (i32 i = 0; i < n; i++) tp[i] = ((double)h[i] + l[i] + c[i]) / 3.0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < p) continue;
        double pos = 0, neg = 0;
        for (i32 j = i - p + 1; j <= i; j++) {
            if (tp[j] > tp[j - 1]) pos += tp[j] * v[j];
            else if (tp[j] < tp[j - 1]) neg += tp[j] * v[j];
        }
        out[i] = (float)(neg == 0 ? (pos == 0 ? 50.0 : 100.0) : 100.0 - 100.0 / (1.0 + pos / neg));
    }
    free(tp);
    return 1;
}

/* Volume oscillator: SMA(V, p1) - SMA(V, p2), in volume units; FLT_FLOOR for the first
 * max(p1,p2)-1 records. */
EXPORT i32 indVolOsc(float *v, i32 p1, i32 p2, float *out, i32 n)
{
    if (n <= 0 || p1 < 1 || p2 < 1) return 0;
    i32 pm = p1 > p2 ? p1 : p2;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < pm - 1) continue;
        double s1 = 0, s2 = 0;
        for (i32 j = i - p1 + 1; j <= i; j++) s1 += v[j];
        for (i32 j = i - p2 + 1; j <= i; j++) s2 += v[j];
        out[i] = (float)(s1 / p1 - s2 / p2);
    }
    return 1;
}

/* Volume accumulation over p bars of ((C-L)-(H-C))/(H-L) * V. type 1 (what the "VA Percent"
 * systems in 094 pass) gives it as a percent of the p bars' total volume, -100..100; any other
 * type gives the plain sum in volume units. First p-1 records are FLT_FLOOR. The open is not
 * used. Note the argument order: open, close, high, low, and type after the count. */
EXPORT i32 indVolAccumulation(float *o, float *c, float *h, float *l, float *v, i32 p,
                              float *out, i32 n, i32 type)
{
    (void)o;
    if (n <= 0 || p < 1) return 0;
    for (i32 i = 0; i < n; i++) {
        out[i] = FLT_FLOOR;
        if (i < p - 1) continue;
        double va = 0, vol = 0;
        for (i32 j = i - p + 1; j <= i; j++) { va += clv_vol(h[j], l[j], c[j], v[j]); vol += v[j]; }
        out[i] = (float)(type == 1 ? (vol == 0 ? 0 : 100.0 * va / vol) : va);
    }
    return 1;
}

/* ---------------------------------------------------------------- zig-zag */

/* Percent zig-zag. A swing counts when it reverses by scalePercent percent of the series'
 * whole range (max of high - min of low over the valid records), so it works alike for
 * prices and for oscillators around zero (the callers pass indicator series, as high and
 * low both). peaks[i] / valleys[i] hold the record of the last confirmed peak / valley as
 * known at record i, relative to the first element passed, or -1 before the first one; at a
 * pivot's own record they hold the pivot before it. */
EXPORT i32 indZigZagOld(float *h, float *l, float scalePercent, i32 *peaks, i32 *valleys, i32 n)
{
    if (n <= 0) return 0;
    double hi = -INFINITY, lo = INFINITY;
    for (i32 i = 0; i < n; i++) {
        if (valid(h[i]) && h[i] > hi) hi = h[i];
        if (valid(l[i]) && l[i] < lo) lo = l[i];
    }
    double t = (hi > lo) ? scalePercent / 100.0 * (hi - lo) : 0;
    i32 lastPeak = -1, lastValley = -1;
    int trend = 0;                 /* 0 not yet known, 1 rising (looking for a peak), -1 falling */
    double cp = 0, cv = 0;         /* candidate peak / valley values */
    i32 cpi = -1, cvi = -1;
    for (i32 i = 0; i < n; i++) {
        if (valid(h[i]) && valid(l[i]) && t > 0) {
            if (cpi < 0) { cp = h[i]; cpi = i; cv = l[i]; cvi = i; }
            if (trend == 0) {             /* until the first swing: running high and low */
                if (h[i] > cp) { cp = h[i]; cpi = i; }
                if (l[i] < cv) { cv = l[i]; cvi = i; }
                if (cp - cv >= t && cpi != cvi) {
                    /* whichever came first is the first pivot; the other extreme, later and
                     * still unbeaten, becomes the candidate for the next one */
                    if (cvi < cpi) { lastValley = cvi; trend = 1; }
                    else { lastPeak = cpi; trend = -1; }
                }
            } else if (trend == 1) {
                if (h[i] > cp) { cp = h[i]; cpi = i; }
                else if (i > cpi && cp - l[i] >= t) {
                    lastPeak = cpi; trend = -1; cv = l[i]; cvi = i;
                }
            } else {
                if (l[i] < cv) { cv = l[i]; cvi = i; }
                else if (i > cvi && h[i] - cv >= t) {
                    lastValley = cvi; trend = 1; cp = h[i]; cpi = i;
                }
            }
        }
        peaks[i] = lastPeak;
        valleys[i] = lastValley;
    }
    return 1;
}
