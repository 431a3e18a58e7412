/*
 * Stand-in for the native numerical engine (TGF_PV.dll): ride quality (IRI, HRI, MRI, ride
 * number) over whole profiles, fixed segments and continuous windows; histogram of values;
 * WIM-site roughness index. Sample intervals in metres, indices in m/km (= mm/m).
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>
#include <string.h>

/* Per-step values of a ride index: rectified IRI slope times 1000 (mean of them is the index)
 * or, for ride number, the squared filtered slope (RN = 5 exp(-160 sqrt(mean))). */
int ride_steps(int idx, int n, const float *l, const float *r, float si, int use250,
                       double *v, int *rn, FortranEvent *ev, const char *src)
{
    if (n < 3 || !(si > 0) || !l)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad sample interval", n);
    int hri = idx == RQ_HRI || idx == RQ_HRI_IRI;
    *rn = idx == RQ_RN || idx == RQ_PTRN || idx == RQ_RN2;
    if (!*rn && idx != RQ_IRI && !hri && idx != RQ_MRI && idx != RQ_MRI_IRI)
        return engine_event(ev, RC_FAILED, 1, src, "Ride quality index %d is not supported", idx);
    int chans = (r && !hri) ? 2 : 1;
    double *z = malloc(n * sizeof *z), *t = malloc(n * sizeof *t), *o = malloc(n * sizeof *o);
    for (int i = 0; i < n; i++) v[i] = 0;
    for (int c = 0; c < chans; c++) {
        const float *p = c ? r : l;
        for (int i = 0; i < n; i++) z[i] = (r && hri) ? 0.5 * ((double)l[i] + r[i]) : p[i];
        if (use250 == YES && si < 0.25) { moving_average(z, n, points_for(0.25, si), t); memcpy(z, t, n * sizeof *z); }
        if (*rn) rn_response(z, n, si, si, o); else qcar_response(z, n, si, si, 80.0, o);
        for (int i = 0; i < n; i++) v[i] += (*rn ? o[i] * o[i] : fabs(o[i]) * 1000.0) / chans;
    }
    free(z); free(t); free(o);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

float ride_finish(double sum, long count, int rn)
{
    if (count <= 0) return -1.0f;
    return rn ? (float)(5.0 * exp(-160.0 * sqrt(sum / count))) : (float)(sum / count);
}

static int ride_full(int excl, int use250, int idx, int n, const float *l, const float *r,
                     const int *flags, float si, float *stat, FortranEvent *ev, const char *src)
{
    double *v = malloc((n > 0 ? n : 1) * sizeof *v);
    int rn, rc = ride_steps(idx, n, l, r, si, use250, v, &rn, ev, src);
    if (rc == RC_SUCCESS) {
        double sum = 0;
        long count = 0;
        for (int i = 1; i < n; i++)
            if (!(excl == YES && flags && flags[i] != 0)) { sum += v[i]; count++; }
        if (count == 0) rc = engine_event(ev, RC_FAILED, 1, src, "Every point is excluded");
        else *stat = ride_finish(sum, count, rn);
    }
    free(v);
    return rc;
}

EXPORT int ride_dlldrv(int useExclusions, int use250, int idx, int n, const float *elev,
                       const int *flags, float si, float *stat, FortranEvent *ev)
{
    return ride_full(useExclusions, use250, idx, n, elev, NULL, flags, si, stat, ev, "ride_dlldrv");
}

EXPORT int ride2chan_dlldrv(int useExclusions, int use250, int idx, int n, const float *left,
                            const float *right, const int *flags, float si, float *stat, FortranEvent *ev)
{
    return ride_full(useExclusions, use250, idx, n, left, right, flags, si, stat, ev, "ride2chan_dlldrv");
}

/* Segments follow one another from the first point; segment j holds pps[j] points and
 * averages the steps ending at its points after the first, plus the step into the next. */
static int ride_seg(int use250, int idx, int n, const float *l, const float *r, float si, int nseg,
                    const int *pps, float *stats, float *actual, FortranEvent *ev, const char *src)
{
    if (nseg <= 0 || !pps) return engine_event(ev, RC_FAILED, 1, src, "No segments");
    double *v = malloc((n > 0 ? n : 1) * sizeof *v);
    int rn, rc = ride_steps(idx, n, l, r, si, use250, v, &rn, ev, src);
    if (rc == RC_SUCCESS) {
        int p = 0;
        for (int j = 0; j < nseg; j++) {
            double sum = 0;
            long count = 0;
            for (int i = p + 1; i <= p + pps[j] && i < n; i++) { sum += v[i]; count++; }
            stats[j] = ride_finish(sum, count, rn);
            actual[j] = (float)(count * si);
            p += pps[j];
        }
    }
    free(v);
    return rc;
}

EXPORT int rideseg_dlldrv(int use250, int idx, int n, const float *data, float si, int nseg,
                          const int *pps, float *stats, float *actual, FortranEvent *ev)
{
    return ride_seg(use250, idx, n, data, NULL, si, nseg, pps, stats, actual, ev, "rideseg_dlldrv");
}

EXPORT int rideseg2chan_dlldrv(int use250, int idx, int n, const float *left, const float *right,
                               float si, int nseg, const int *pps, float *stats, float *actual, FortranEvent *ev)
{
    return ride_seg(use250, idx, n, left, right, si, nseg, pps, stats, actual, ev, "rideseg2chan_dlldrv");
}

/* Index over a window of the base length centred on each point (shortened at the ends). */
static int ride_con(int use250, int idx, int n, const float *l, const float *r, float si, float base,
                    float *out, FortranEvent *ev, const char *src)
{
    if (n >= 2 && si > 0 && (base < si || base > (n - 1) * si))
        return engine_event(ev, RC_FAILED, 1, src, "Base length %g is not within the profile length %g",
                            base, (n - 1) * si);
    double *v = malloc((n > 0 ? n : 1) * sizeof *v);
    int rn, rc = ride_steps(idx, n, l, r, si, use250, v, &rn, ev, src);
    if (rc == RC_SUCCESS) {
        double *c = malloc((n + 1) * sizeof *c);
        int k = (int)floor(base / si + 0.5);
        c[0] = c[1] = 0;
        for (int i = 1; i < n; i++) c[i + 1] = c[i] + v[i];
        for (int i = 0; i < n; i++) {
            int a = i - k / 2 + 1, b = a + k - 1;
            if (a < 1) { a = 1; b = k; }
            if (b > n - 1) { b = n - 1; a = b - k + 1 < 1 ? 1 : b - k + 1; }
            out[i] = ride_finish(c[b + 1] - c[a], b - a + 1, rn);
        }
        free(c);
    }
    free(v);
    return rc;
}

EXPORT int ridecon_dlldrv(int use250, float si, float base, int idx, int n, const float *elev,
                          float *out, FortranEvent *ev)
{
    return ride_con(use250, idx, n, elev, NULL, si, base, out, ev, "ridecon_dlldrv");
}

EXPORT int ridecon2chan_dlldrv(int use250, int idx, int n, const float *left, const float *right,
                               float si, float base, float *out, FortranEvent *ev)
{
    return ride_con(use250, idx, n, left, right, si, base, out, ev, "ridecon2chan_dlldrv");
}

/* Percent of the included values in each class: class 0 below the lower bound, classes
 * 1 .. n-2 of the class interval from the lower bound (the last ends at the upper bound),
 * class n-1 at or above the upper bound. PercentOutOfSpec: percent at or above afThreshold. */
EXPORT int histgrm_dlldrv(int useExclusions, int nint, int npts, float lb, float ub, float ci,
                          float thr, const float *values, const int *flags, float *freq,
                          float *pctOut, FortranEvent *ev)
{
    const char *src = "histgrm_dlldrv";
    if (nint < 2 || npts <= 0 || !values || !(ci > 0) || ub < lb)
        return engine_event(ev, RC_FAILED, 1, src, "Bad histogram inputs");
    long total = 0, over = 0;
    long *count = calloc(nint, sizeof *count);
    for (int i = 0; i < npts; i++) {
        float x = values[i];
        if (isnan(x) || (useExclusions == YES && flags && flags[i] != 0)) continue;
        int j;
        if (x < lb) j = 0;
        else if (x >= ub) j = nint - 1;
        else {
            j = 1 + (int)floor((x - lb) / ci);
            if (j > nint - 2) j = nint - 2;
            if (j < 1) j = nint > 2 ? 1 : 0;
        }
        count[j]++;
        total++;
        if (x >= thr) over++;
    }
    int rc = RC_SUCCESS;
    if (total == 0) rc = engine_event(ev, RC_FAILED, 1, src, "No values to count");
    else {
        for (int j = 0; j < nint; j++) freq[j] = (float)(100.0 * count[j] / total);
        *pctOut = (float)(100.0 * over / total);
        engine_ok(ev, src);
    }
    free(count);
    return rc;
}

/* WIM-site roughness: at each point the mean rectified IRI slope (m/km) over the shrouding
 * distance approaching it; the bridging filter is the 250 mm tyre-bridging moving average. */
EXPORT int wimindex_dlldrv(int useBridging, float si, float shroud, int n, const float *prof,
                           float *rough, FortranEvent *ev)
{
    const char *src = "wimindex_dlldrv";
    if (n < 3 || !(si > 0) || !(shroud > 0))
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad interval", n);
    double *v = malloc(n * sizeof *v), *c = malloc((n + 1) * sizeof *c);
    int rn, rc = ride_steps(RQ_IRI, n, prof, NULL, si, useBridging, v, &rn, ev, src);
    if (rc == RC_SUCCESS) {
        int k = (int)floor(shroud / si + 0.5);
        c[0] = c[1] = 0;
        for (int i = 1; i < n; i++) c[i + 1] = c[i] + v[i];
        for (int i = 1; i < n; i++) {
            int a = i - k + 1 < 1 ? 1 : i - k + 1;
            rough[i] = (float)((c[i + 1] - c[a]) / (i - a + 1));
        }
        rough[0] = rough[1];
    }
    free(v); free(c);
    return rc;
}
