/* Stand-in for the Windows DLL GredProcesKernelF6.DLL, written from its callers in 001 and 002
   (not the original). Only the routines that a job calls. Arguments come by reference (VB Declare
   ByRef); arrays start at the VB element passed, so index 0 here is the caller's element (1), and
   sample numbers in arguments and results are 1-based as in the callers. */
#include <stdlib.h>
#include <math.h>

void CopyArray(const int *n, const float *c, const float *a, float *b)
{
    for (int i = 0; i < *n; i++) b[i] = *c * a[i];
}

/* Running mean: k is the number of sweeps averaged so far, this one included. */
void MeanArray(const int *k, const int *n, const float *v, float *m)
{
    for (int i = 0; i < *n; i++) m[i] += (v[i] - m[i]) / *k;
}

void BCKGRemoval(const int *n, float *v, const float *m)
{
    for (int i = 0; i < *n; i++) v[i] -= m[i];
}

void ApplySTC(const int *n, float *v, const float *stc)
{
    for (int i = 0; i < *n; i++) v[i] *= stc[i];
}

/* Sample off becomes sample 1; the freed tail is zeroed. */
void ShiftSoilcalibration(const int *n, const int *off, float *v)
{
    int o = *off < 1 ? 1 : *off;
    for (int i = o - 1; i < *n; i++) v[i - o + 1] = v[i];
    for (int i = *n - o + 1; i < *n; i++) v[i] = 0;
}

/* Time zero of a mean trace: the first sample of the lobe that holds the strongest peak, i.e. the
   sample just after the zero crossing that leads into it. */
void ZeroCross(int *off, const int *n, const float *v)
{
    int p = 0;
    for (int i = 1; i < *n; i++) if (fabsf(v[i]) > fabsf(v[p])) p = i;
    while (p > 0 && v[p - 1] * v[p] > 0) p--;
    *off = p + 1;
}

/* Zero-phase band-pass (symmetric Hamming-windowed sinc), dt in s, fmin/fmax in Hz. The kernel
   spans two periods of the lowest frequency each side, at most the trace length. */
static void BandPass(float dt, float fmin, float fmax, int n, float *v)
{
    double f1 = fmin * dt, f2 = fmax * dt;
    if (f1 < 0) f1 = 0;
    if (f2 > 0.5) f2 = 0.5;
    if (n < 2 || f1 >= f2) return;
    int m = (int)ceil(2.0 / (f1 > 0 ? f1 : f2));
    if (m > n - 1) m = n - 1;
    double *h = malloc((m + 1) * sizeof *h);
    float *w = malloc(n * sizeof *w);
    h[0] = 2 * (f2 - f1);
    for (int k = 1; k <= m; k++)
        h[k] = (sin(2 * M_PI * f2 * k) - sin(2 * M_PI * f1 * k)) / (M_PI * k) * (0.54 + 0.46 * cos(M_PI * k / m));
    for (int i = 0; i < n; i++) {
        double s = h[0] * v[i];
        for (int k = 1; k <= m; k++) s += h[k] * ((i - k >= 0 ? v[i - k] : 0) + (i + k < n ? v[i + k] : 0));
        w[i] = (float)s;
    }
    for (int i = 0; i < n; i++) v[i] = w[i];
    free(h);
    free(w);
}

void FilterFir(const float *dt, const float *fmin, const float *fmax, const int *n, float *v)
{
    BandPass(*dt, *fmin, *fmax, *n, v);
}

void FilterFirA(const float *dt, const float *fmin, const float *fmax, const int *n, float *v)
{
    BandPass(*dt, *fmin, *fmax, *n, v);
}

/* Running mean of the power v^2 (linear), k as in MeanArray. */
void MeanPowerArray(const int *k, const int *n, const float *v, float *mp)
{
    for (int i = 0; i < *n; i++) mp[i] += (v[i] * v[i] - mp[i]) / *k;
}

/* Gain that brings the smoothed mean power to 1 V rms, for samples off..n. The mean power is left
   in dB, as the callers keep it between updates (they turn it back to linear before adding). */
void StcSmoothCoeff(const int *n, const int *off, float *mp, float *stc)
{
    int a = *off < 1 ? 0 : *off - 1, b = *n, w = b / 32 + 1;
    if (b <= a) return;
    double *cum = malloc((b - a + 1) * sizeof *cum);
    cum[0] = 0;
    for (int i = a; i < b; i++) cum[i - a + 1] = cum[i - a] + mp[i];
    for (int i = a; i < b; i++) {
        int lo = i - w < a ? a : i - w, hi = i + w >= b ? b - 1 : i + w;
        double p = (cum[hi - a + 1] - cum[lo - a]) / (hi - lo + 1);
        stc[i] = (float)(1 / sqrt(p > 1e-12 ? p : 1e-12));
        mp[i] = (float)(10 * log10(mp[i] > 1e-12f ? mp[i] : 1e-12f));
    }
    free(cum);
}

/* Diffraction hyperbolas: for sample s (two-way time (s - off) * dt) and i cells of xcell away
   along X, the sample where a point scatterer that appears at s under the antenna is seen.
   TX and RX sit at their positions (bistatic distance dbist added along X) around their midpoint,
   the scatterer below it. Depth follows from time and velocity, so ycell is not needed. */
static int mW, mOff, mN, *mTab;
static double mV, mXc, mDt, mAx, mAy, mBx, mBy;

static int Hyper(int s, int i)
{
    double t0 = (s - mOff) * mDt, x = i * mXc;
    if (i == 0 || t0 <= 0 || mV <= 0) return s;
    double r = mV * t0 / 2, z2 = r * r - mAx * mAx - mAy * mAy;
    if (z2 < 0) z2 = 0;
    double t = (sqrt((mAx - x) * (mAx - x) + mAy * mAy + z2) + sqrt((mBx - x) * (mBx - x) + mBy * mBy + z2)) / mV;
    return mOff + (int)lround(t / mDt);
}

static int MaskAt(int s, int i)
{
    if (mTab && s >= 1 && s <= mN && i >= 0 && i <= mW) return mTab[(s - 1) * (mW + 1) + i];
    return Hyper(s, i);
}

static int Cells(double d)
{
    return mXc > 0 ? (int)lround(fabs(d) / mXc) : 0;
}

void ComputeMask(const int *wnd, const int *off, const int *n, const float *dbist, const float *vel,
                 const float *xcell, const float *ycell, const float *dt,
                 const float *xtx, const float *ytx, const float *xrx, const float *yrx)
{
    double xm = (*xtx + *xrx) / 2.0, ym = (*ytx + *yrx) / 2.0;
    (void)ycell;
    free(mTab);
    mTab = NULL;
    mW = *wnd; mOff = *off; mN = *n; mV = *vel; mXc = *xcell; mDt = *dt;
    mAx = *xtx - xm - *dbist / 2.0; mAy = *ytx - ym;
    mBx = *xrx - xm + *dbist / 2.0; mBy = *yrx - ym;
    if (mN < 1 || mW < 0) return;
    int *t = malloc((size_t)mN * (mW + 1) * sizeof *t);
    for (int s = 1; s <= mN; s++)
        for (int i = 0; i <= mW; i++) t[(s - 1) * (mW + 1) + i] = Hyper(s, i);
    mTab = t;
}

/* Hyperbola of sample s for offsets 1..camp cells. */
void GetMask(const int *s, const int *camp, int *hyp)
{
    for (int i = 1; i <= *camp; i++) hyp[i - 1] = MaskAt(*s, i);
}

/* Adds to mig, for samples s1..s2, the sweep recorded dx metres away along its hyperbolas. */
void MigrationTDStep(const int *n, const int *s1, const int *s2, const float *dx, const float *sweep, float *mig)
{
    int i = Cells(*dx), last = *s2 < *n ? *s2 : *n;
    if (i > mW) return;
    for (int s = *s1 < 1 ? 1 : *s1; s <= last; s++) {
        int h = MaskAt(s, i);
        if (h >= 1 && h <= *n) mig[s - 1] += sweep[h - 1];
    }
}

/* Migration across nch channels at lateral positions x: mat holds channel c's sweep at c*n.
   mig, for the channel at x0, becomes the sum along the hyperbolas over all channels. */
void MigrationTDAll(const int *nch, const int *n, const int *s1, const int *s2, const float *x0,
                    const float *x, const float *mat, float *mig)
{
    int last = *s2 < *n ? *s2 : *n;
    for (int s = *s1 < 1 ? 1 : *s1; s <= last; s++) {
        double sum = 0;
        for (int c = 0; c < *nch; c++) {
            int i = Cells(x[c] - *x0), h = i <= mW ? MaskAt(s, i) : 0;
            if (h >= 1 && h <= *n) sum += mat[c * *n + h - 1];
        }
        mig[s - 1] = (float)sum;
    }
}

/* Peak power (v^2) of each layer of cl samples: the callers scale it by 10^(dB/10). */
void MaxForLayers(const int *nl, const int *cl, const float *sweep, float *max)
{
    for (int j = 0; j < *nl; j++) {
        float m = 0;
        for (int i = j * *cl; i < (j + 1) * *cl; i++) if (sweep[i] * sweep[i] > m) m = sweep[i] * sweep[i];
        max[j] = m;
    }
}

/* 1 where a layer exceeds its threshold, else 0. */
void ApplyThreshold(const int *n, const float *th, float *v)
{
    for (int i = 0; i < *n; i++) v[i] = v[i] > th[i] ? 1.0f : 0.0f;
}
