/*
 * Stand-in for the native numerical engine (TGF_PV.dll): power spectral density by FFT
 * periodogram with octave or constant-width band averaging, and the screener's spectral
 * checks (high-pass and low-pass filtering of a profile, skewed PSD) read from the slope PSD.
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>

EXPORT int psd_dll(int start, int end, int type, int octave, int bandsPerOctave, float constInterval,
                   int arraySize, float si, const float *input, float *freq, float *psd,
                   int *outStart, int *outStop, FortranEvent *ev)
{
    const char *src = "psd_dll";
    int n = end - start + 1;
    if (!input || start < 0 || n < 16 || !(si > 0) || type < 1 || type > 3)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad PSD inputs", n);
    /* elevation, slope (first difference) or acceleration (second difference) */
    int m = n - (type - 1);
    double *x = malloc(n * sizeof *x), *f, *g;
    for (int i = 0; i < n; i++) x[i] = input[start + i];
    for (int d = 1; d < type; d++)
        for (int i = 0; i < n - d; i++) x[i] = (x[i + 1] - x[i]) / si;
    if (type == 1) { /* elevation: linear trend removed as well as the mean */
        double sx = 0, sy = 0, sxx = 0, sxy = 0;
        for (int i = 0; i < m; i++) { sx += i; sy += x[i]; sxx += (double)i * i; sxy += i * x[i]; }
        double b = (m * sxy - sx * sy) / (m * sxx - sx * sx), a = (sy - b * sx) / m;
        for (int i = 0; i < m; i++) x[i] -= a + b * i;
    }
    int lines = psd_lines(x, m, si, &f, &g);
    double *fo = malloc(lines * sizeof *fo), *go = malloc(lines * sizeof *go);
    int count = psd_bands(f, g, lines, octave == YES ? (bandsPerOctave > 0 ? bandsPerOctave : 1) : 0,
                          octave == YES ? 0 : constInterval, fo, go, arraySize < lines ? arraySize : lines);
    for (int i = 0; i < count; i++) { freq[i] = (float)fo[i]; psd[i] = (float)go[i]; }
    free(x); free(f); free(g); free(fo); free(go);
    if (count < 1) return engine_event(ev, RC_FAILED, 1, src, "No PSD bands");
    *outStart = 0;
    *outStop = count - 1;
    engine_ok(ev, src);
    return RC_SUCCESS;
}

/* Slope PSD in third-octave bands; units of the profile (the screener passes feet). */
static int slope_bands(const float *z, int n, float dx, double **fo, double **go)
{
    double *s = malloc((n - 1) * sizeof *s), *f, *g;
    for (int i = 1; i < n; i++) s[i - 1] = (z[i] - z[i - 1]) / dx;
    int lines = psd_lines(s, n - 1, dx, &f, &g);
    *fo = malloc(lines * sizeof **fo);
    *go = malloc(lines * sizeof **go);
    int count = psd_bands(f, g, lines, 3, 0, *fo, *go, lines);
    free(s); free(f); free(g);
    return count;
}

static int cmp(const void *a, const void *b)
{
    double x = *(const double *)a, y = *(const double *)b;
    return x < y ? -1 : x > y;
}

/* Reference level: median slope PSD of the bands between 5 and 50 (profile units). */
static double reference_level(const double *f, const double *g, int c)
{
    double v[64];
    int k = 0;
    for (int i = 0; i < c && k < 64; i++) if (f[i] >= 1 / 50.0 && f[i] <= 1 / 5.0) v[k++] = g[i];
    if (k == 0) return -1;
    qsort(v, k, sizeof *v, cmp);
    return v[k / 2];
}

/* The profile must span 100 units (feet) so that the reference band is resolved; -1 if not. */
static int spectral_setup(int n, const float *z, float dx, double **f, double **g, double *ref,
                          FortranEvent *ev, const char *src)
{
    if (!z || n < 16 || !(dx > 0) || (n - 1) * dx < 100) {
        engine_event(ev, RC_FAILED, 1, src, "Profile too short (%d points)", n);
        return -1;
    }
    int c = slope_bands(z, n, dx, f, g);
    *ref = reference_level(*f, *g, c);
    if (*ref <= 0) {
        free(*f); free(*g);
        engine_event(ev, RC_FAILED, 1, src, "No reference band");
        return -1;
    }
    return c;
}

/* Low-pass check: the cutoff is the longest wavelength under 5 where the slope PSD drops under
 * a quarter of the reference (half its amplitude). Severe at 4 and over, mild at 1 and over. */
EXPORT int TGF_LPF_dlldrv(int n, const float *z, float dx, int *severity, float *cutoff, FortranEvent *ev)
{
    const char *src = "TGF_LPF_dlldrv";
    double *f, *g, ref;
    int c = spectral_setup(n, z, dx, &f, &g, &ref, ev, src);
    if (c < 0) return RC_FAILED;
    *cutoff = 0;
    for (int i = 0; i < c; i++)
        if (f[i] > 1 / 5.0 && g[i] < ref / 4) { *cutoff = (float)(1 / f[i]); break; }
    *severity = *cutoff >= 4 ? 3 : *cutoff >= 1 ? 2 : 1;
    free(f); free(g);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

/* High-pass check: the cutoff is the shortest wavelength over 50 (up to a quarter of the
 * profile, at most 400) where the slope PSD drops under a quarter of the reference; the
 * profile counts as filtered when that cutoff is 150 or shorter. */
EXPORT int TGF_HPF_dlldrv(int n, const float *z, float dx, int *severity, float *cutoff, FortranEvent *ev)
{
    const char *src = "TGF_HPF_dlldrv";
    double *f, *g, ref;
    int c = spectral_setup(n, z, dx, &f, &g, &ref, ev, src);
    if (c < 0) return RC_FAILED;
    double longest = (n - 1) * dx / 4 < 400 ? (n - 1) * dx / 4 : 400;
    *cutoff = 0;
    for (int i = c - 1; i >= 0; i--)
        if (f[i] < 1 / 50.0 && 1 / f[i] <= longest && g[i] < ref / 4) { *cutoff = (float)(1 / f[i]); break; }
    *severity = (*cutoff > 0 && *cutoff <= 150) ? 2 : 1;
    free(f); free(g);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

/* Skewed PSD: the slope PSD of the third-octave bands from 4 to 100 taken as weights over
 * log2 wavenumber. Skewness over 0.4 (power massed at long wavelengths) is wavy, under -0.4
 * choppy; with a peaked spread (kurtosis over 3) the peak's side decides. Else normal. */
EXPORT int TGF_SKW_dlldrv(int n, const float *z, float dx, int *type, FortranEvent *ev)
{
    const char *src = "TGF_SKW_dlldrv";
    double *f, *g, ref;
    int c = spectral_setup(n, z, dx, &f, &g, &ref, ev, src);
    if (c < 0) return RC_FAILED;
    double sw = 0, m1 = 0, m2 = 0, m3 = 0, m4 = 0, peak = 0, fpeak = 0;
    for (int i = 0; i < c; i++)
        if (f[i] >= 1 / 100.0 && f[i] <= 1 / 4.0) {
            sw += g[i]; m1 += g[i] * log2(f[i]);
            if (g[i] > peak) { peak = g[i]; fpeak = f[i]; }
        }
    int rc = RC_SUCCESS;
    if (sw <= 0) rc = engine_event(ev, RC_FAILED, 1, src, "No PSD in the 4 to 100 band");
    else {
        m1 /= sw;
        for (int i = 0; i < c; i++)
            if (f[i] >= 1 / 100.0 && f[i] <= 1 / 4.0) {
                double d = log2(f[i]) - m1;
                m2 += g[i] * d * d; m3 += g[i] * d * d * d; m4 += g[i] * d * d * d * d;
            }
        m2 /= sw; m3 /= sw; m4 /= sw;
        double skew = m2 > 0 ? m3 / pow(m2, 1.5) : 0, kurt = m2 > 0 ? m4 / (m2 * m2) : 0;
        if (skew > 0.4) *type = 2;
        else if (skew < -0.4) *type = 3;
        else if (kurt > 3) *type = log2(fpeak) < log2(1 / 20.0) ? 2 : 3;
        else *type = 1;
        engine_ok(ev, src);
    }
    free(f); free(g);
    return rc;
}
