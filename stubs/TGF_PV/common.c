/*
 * Stand-in for the native numerical engine (TGF_PV.dll, BRAVAREN_PV.dll): shared numerical
 * helpers. Quarter-car after the published IRI definition (Sayers, World Bank Technical Paper
 * 46; ASTM E1926), Butterworth filters by the bilinear transform, PSD by FFT periodogram.
 */
#include "engine.h"
#include <math.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

int engine_event(FortranEvent *ev, int code, int type, const char *source, const char *fmt, ...)
{
    if (ev) {
        va_list ap;
        memset(ev, 0, sizeof *ev);
        va_start(ap, fmt);
        vsnprintf(ev->Description, sizeof ev->Description, fmt, ap);
        va_end(ap);
        snprintf(ev->Source, sizeof ev->Source, "%s", source);
        ev->Number = code;
        ev->Type = type;
    }
    return code;
}

void engine_ok(FortranEvent *ev, const char *source)
{
    engine_event(ev, 0, 0, source, "");
}

int points_for(double length, double dx)
{
    int k = (int)floor(length / dx + 0.5);
    if (k < 1) k = 1;
    if (k % 2 == 0) k += 1;
    return k;
}

void moving_average(const double *x, int n, int k, double *out)
{
    int h = k / 2;
    double *c = malloc((n + 1) * sizeof *c);
    c[0] = 0;
    for (int i = 0; i < n; i++) c[i + 1] = c[i] + x[i];
    for (int i = 0; i < n; i++) {
        int a = i - h < 0 ? 0 : i - h, b = i + h > n - 1 ? n - 1 : i + h;
        out[i] = (c[b + 1] - c[a]) / (b - a + 1);
    }
    free(c);
}

/* ---- quarter-car ---- */

static void mat_mul(const double a[4][4], const double b[4][4], double r[4][4])
{
    double t[4][4];
    for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++) {
            t[i][j] = 0;
            for (int k = 0; k < 4; k++) t[i][j] += a[i][k] * b[k][j];
        }
    memcpy(r, t, sizeof t);
}

/* State transition matrix exp(A dt) by scaling and squaring, and the input matrix
 * A^-1 (exp(A dt) - I) B, for the standard quarter-car with the golden-car coefficients. */
static void qcar_matrices(double dt, double st[4][4], double pr[4])
{
    const double k1 = 653.0, k2 = 63.3, c = 6.0, mu = 0.15;
    double a[4][4] = {{0, 1, 0, 0}, {-k2, -c, k2, c}, {0, 0, 0, 1},
                      {k2 / mu, c / mu, -(k1 + k2) / mu, -c / mu}};
    double b[4] = {0, 0, 0, k1 / mu};
    double m[4][4], term[4][4], e[4][4];
    double norm = 0;
    int s = 0;
    for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++) {
            m[i][j] = a[i][j] * dt;
            if (fabs(m[i][j]) > norm) norm = fabs(m[i][j]);
        }
    while (norm * 4 > 0.5) { norm /= 2; s++; }
    for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++) { m[i][j] /= (double)(1 << s); e[i][j] = term[i][j] = (i == j); }
    for (int k = 1; k <= 14; k++) {
        mat_mul(term, m, term);
        for (int i = 0; i < 4; i++)
            for (int j = 0; j < 4; j++) { term[i][j] /= k; e[i][j] += term[i][j]; }
    }
    for (int k = 0; k < s; k++) mat_mul(e, e, e);
    memcpy(st, e, sizeof e);
    /* solve A y = (ST - I) B by Gaussian elimination */
    double g[4][5];
    for (int i = 0; i < 4; i++) {
        double r = 0;
        for (int j = 0; j < 4; j++) { g[i][j] = a[i][j]; r += (e[i][j] - (i == j)) * b[j]; }
        g[i][4] = r;
    }
    for (int col = 0; col < 4; col++) {
        int p = col;
        for (int i = col + 1; i < 4; i++) if (fabs(g[i][col]) > fabs(g[p][col])) p = i;
        for (int j = 0; j < 5; j++) { double t = g[col][j]; g[col][j] = g[p][j]; g[p][j] = t; }
        for (int i = 0; i < 4; i++) {
            if (i == col) continue;
            double f = g[i][col] / g[col][col];
            for (int j = col; j < 5; j++) g[i][j] -= f * g[col][j];
        }
    }
    for (int i = 0; i < 4; i++) pr[i] = g[i][4] / g[i][i];
}

void qcar_response(const double *z, int n, double dx, double dx_m, double v, double *out)
{
    double st[4][4], pr[4], x[4], y[4];
    if (v <= 0) v = 80.0;
    qcar_matrices(dx_m / (v / 3.6), st, pr);
    int k = (int)floor(11.0 / dx_m + 0.5);
    if (k > n - 1) k = n - 1;
    if (k < 1) k = 1;
    double s0 = (z[k] - z[0]) / (k * dx);
    x[0] = s0; x[1] = 0; x[2] = s0; x[3] = 0;
    for (int i = 1; i < n; i++) {
        double u = (z[i] - z[i - 1]) / dx;
        for (int r = 0; r < 4; r++) {
            y[r] = pr[r] * u;
            for (int j = 0; j < 4; j++) y[r] += st[r][j] * x[j];
        }
        memcpy(x, y, sizeof x);
        out[i] = x[0] - x[2];
    }
    out[0] = n > 1 ? out[1] : 0;
}

/* Ride-number slope filter: the profile slope band-passed between 80 m and 2 m wavelengths
 * (second-order Butterworth sections, zero phase); its RMS is the profile index PI, and
 * RN = 5 exp(-160 PI) (ASTM E1489 form). */
void rn_response(const double *z, int n, double dx, double dx_m, double *out)
{
    if (n < 2) { if (n == 1) out[0] = 0; return; }
    double *s = malloc((n - 1) * sizeof *s);
    for (int i = 1; i < n; i++) s[i - 1] = (z[i] - z[i - 1]) / dx;
    butterworth(s, n - 1, 2, dx_m / 80.0, 1);
    if (dx_m / 2.0 < 0.45) butterworth(s, n - 1, 2, dx_m / 2.0, 0);
    for (int i = 1; i < n; i++) out[i] = s[i - 1];
    out[0] = out[1];
    free(s);
}

/* ---- Butterworth ---- */

typedef struct { double b0, b1, b2, a1, a2; } biquad;

static void run_section(const biquad *q, double *x, int n, int backward)
{
    int i0 = backward ? n - 1 : 0, di = backward ? -1 : 1;
    double x0 = x[i0];
    double gain = (q->b0 + q->b1 + q->b2) / (1 + q->a1 + q->a2);
    double y0 = gain * x0;
    double z2 = q->b2 * x0 - q->a2 * y0, z1 = q->b1 * x0 - q->a1 * y0 + z2;
    for (int k = 0, i = i0; k < n; k++, i += di) {
        double in = x[i], y = q->b0 * in + z1;
        z1 = q->b1 * in - q->a1 * y + z2;
        z2 = q->b2 * in - q->a2 * y;
        x[i] = y;
    }
}

void butterworth(double *x, int n, int order, double fc, int highpass)
{
    biquad q[8];
    int m = 0;
    if (n < 2 || fc <= 0 || fc >= 0.5) return;
    double K = tan(M_PI * fc);
    for (int k = 0; k < order / 2; k++) {
        double th = (order % 2 == 0) ? M_PI * (2 * k + 1) / (2.0 * order) : M_PI * (k + 1) / order;
        double Q = 1.0 / (2 * cos(th)), nrm = 1.0 / (1 + K / Q + K * K);
        q[m].a1 = 2 * (K * K - 1) * nrm;
        q[m].a2 = (1 - K / Q + K * K) * nrm;
        if (highpass) { q[m].b0 = nrm; q[m].b1 = -2 * nrm; }
        else { q[m].b0 = K * K * nrm; q[m].b1 = 2 * K * K * nrm; }
        q[m].b2 = q[m].b0;
        m++;
    }
    if (order % 2) {
        double nrm = 1.0 / (1 + K);
        q[m].a1 = (K - 1) * nrm; q[m].a2 = 0; q[m].b2 = 0;
        if (highpass) { q[m].b0 = nrm; q[m].b1 = -nrm; }
        else { q[m].b0 = K * nrm; q[m].b1 = K * nrm; }
        m++;
    }
    for (int k = 0; k < m; k++) run_section(&q[k], x, n, 0);
    for (int k = 0; k < m; k++) run_section(&q[k], x, n, 1);
}

void line_fit(const float *x, int s, int e, double *a, double *b)
{
    double n = e - s + 1, sx = 0, sy = 0, sxx = 0, sxy = 0;
    for (int i = s; i <= e; i++) {
        double t = i - s;
        sx += t; sy += x[i]; sxx += t * t; sxy += t * x[i];
    }
    double d = n * sxx - sx * sx;
    *b = d != 0 ? (n * sxy - sx * sy) / d : 0;
    *a = (sy - *b * sx) / n - *b * s;
}

/* ---- wavelength filter ---- */

int wavelength_filter(const double *z, int s, int e, double dx, FilterConditioning *p, double *out)
{
    int m = e - s + 1, lo = 0, hi = m - 1;
    double lshort = p->ShortWavelengthCutoff, llong = p->LongWavelengthCutoff;
    if (m < 3 || dx <= 0) return RC_FAILED;
    double *w = malloc(m * sizeof *w), *t = malloc(m * sizeof *t);
    memcpy(w, z + s, m * sizeof *w);
    int rc = RC_SUCCESS, slope_done = 0;
    if (p->Apply250mmFilter == YES && dx < 0.25) {
        moving_average(w, m, points_for(0.25, dx), t);
        memcpy(w, t, m * sizeof *w);
    }
    switch (p->MainFilterType) {
    case 1: { /* moving average */
        int ks = lshort > 0 ? points_for(lshort, dx) : 1, kl = llong > 0 ? points_for(llong, dx) : 0;
        int sub = p->SubFilterType, h = 0;
        if ((sub != 3 && lshort <= 0) || (sub != 2 && llong <= 0) || (sub != 2 && kl > m)) { rc = RC_FAILED; break; }
        if (sub != 3) { moving_average(w, m, ks, t); memcpy(w, t, m * sizeof *w); h = ks / 2; }
        if (sub != 2) { moving_average(w, m, kl, t); for (int i = 0; i < m; i++) w[i] -= t[i]; h = kl / 2; }
        if (sub == 1) h = ks / 2 > kl / 2 ? ks / 2 : kl / 2;
        lo = h; hi = m - 1 - h;
        break;
    }
    case 2: /* IRI quarter-car slope, per 1000 (mm/m for metres) */
        qcar_response(w, m, dx, dx, p->Velocity, t);
        for (int i = 0; i < m; i++) w[i] = t[i] * 1000.0;
        slope_done = 1;
        break;
    case 3: /* ride-number slope */
        rn_response(w, m, dx, dx, t);
        for (int i = 0; i < m; i++) w[i] = t[i] * 1000.0;
        slope_done = 1;
        break;
    case 4: { /* Butterworth */
        int sub = p->SubFilterType;
        if ((sub != 3 && lshort <= 0) || (sub != 2 && llong <= 0)) { rc = RC_FAILED; break; }
        if (sub == 2) butterworth(w, m, 3, dx / lshort, 0);
        else if (sub == 3) butterworth(w, m, 3, dx / llong, 1);
        else { butterworth(w, m, 2, dx / llong, 1); butterworth(w, m, 2, dx / lshort, 0); }
        break;
    }
    case 5: { /* anti-smoothing: profile less its moving average over the short cutoff */
        double base = lshort > 0 ? lshort : 0.25;
        int k = points_for(base, dx);
        if (k > m) { rc = RC_FAILED; break; }
        moving_average(w, m, k, t);
        for (int i = 0; i < m; i++) w[i] -= t[i];
        lo = k / 2; hi = m - 1 - k / 2;
        break;
    }
    case 6: { /* detrend: least-squares line removed */
        double sx = 0, sy = 0, sxx = 0, sxy = 0;
        for (int i = 0; i < m; i++) { sx += i; sy += w[i]; sxx += (double)i * i; sxy += i * w[i]; }
        double b = (m * sxy - sx * sy) / (m * sxx - sx * sx), a = (sy - b * sx) / m;
        for (int i = 0; i < m; i++) w[i] -= a + b * i;
        break;
    }
    default:
        break;
    }
    if (rc == RC_SUCCESS && p->OutputType == 2 && !slope_done) {
        for (int i = 0; i < m; i++) {
            int a = i > 0 ? i - 1 : 0, b = i < m - 1 ? i + 1 : m - 1;
            t[i] = (w[b] - w[a]) / ((b - a) * dx) * 1000.0;
        }
        memcpy(w, t, m * sizeof *w);
    }
    if (rc == RC_SUCCESS && hi < lo) rc = RC_FAILED;
    if (rc == RC_SUCCESS) {
        memcpy(out + s, w, m * sizeof *w);
        p->OutputStartIndex = s + lo;
        p->OutputStopIndex = s + hi;
    }
    free(w); free(t);
    return rc;
}

/* ---- PSD ---- */

static void fft(double *re, double *im, int n)
{
    for (int i = 1, j = 0; i < n; i++) {
        int bit = n >> 1;
        for (; j & bit; bit >>= 1) j ^= bit;
        j ^= bit;
        if (i < j) { double t = re[i]; re[i] = re[j]; re[j] = t; t = im[i]; im[i] = im[j]; im[j] = t; }
    }
    for (int len = 2; len <= n; len <<= 1) {
        double ang = -2 * M_PI / len;
        for (int i = 0; i < n; i += len)
            for (int k = 0; k < len / 2; k++) {
                double wr = cos(ang * k), wi = sin(ang * k);
                double ur = re[i + k], ui = im[i + k];
                double vr = re[i + k + len / 2] * wr - im[i + k + len / 2] * wi;
                double vi = re[i + k + len / 2] * wi + im[i + k + len / 2] * wr;
                re[i + k] = ur + vr; im[i + k] = ui + vi;
                re[i + k + len / 2] = ur - vr; im[i + k + len / 2] = ui - vi;
            }
    }
}

/* Mean removed, 10 % cosine taper, zero padded to a power of two; one-sided PSD lines
 * G(f) = 2 dx |X(f)|^2 / sum(w^2) at f = k / (N dx), k = 1 .. N/2. */
int psd_lines(const double *x, int n, double dx, double **f, double **g)
{
    int N = 1;
    while (N < n) N <<= 1;
    double *re = calloc(N, sizeof *re), *im = calloc(N, sizeof *im), mean = 0, ww = 0;
    for (int i = 0; i < n; i++) mean += x[i];
    mean /= n;
    int taper = n / 20;
    for (int i = 0; i < n; i++) {
        double w = 1;
        if (taper > 0 && i < taper) w = 0.5 * (1 - cos(M_PI * (i + 0.5) / taper));
        if (taper > 0 && i >= n - taper) w = 0.5 * (1 - cos(M_PI * (n - i - 0.5) / taper));
        re[i] = (x[i] - mean) * w;
        ww += w * w;
    }
    fft(re, im, N);
    int m = N / 2;
    *f = malloc(m * sizeof **f);
    *g = malloc(m * sizeof **g);
    for (int k = 1; k <= m; k++) {
        (*f)[k - 1] = k / (N * dx);
        (*g)[k - 1] = 2 * dx * (re[k] * re[k] + im[k] * im[k]) / ww;
    }
    free(re); free(im);
    return m;
}

int psd_bands(const double *f, const double *g, int m, int b, double df, double *fo, double *go, int max)
{
    int count = 0;
    if (b <= 0 && df <= 0) {
        for (int k = 0; k < m && count < max; k++, count++) { fo[count] = f[k]; go[count] = g[k]; }
        return count;
    }
    int k = 0;
    if (b > 0) {
        /* bands centred on 2^(j/b) cycles per unit, edges half a band either side */
        int j = (int)floor(log2(f[0]) * b);
        while (k < m && count < max) {
            double lo = pow(2, (j - 0.5) / b), hi = pow(2, (j + 0.5) / b), sum = 0;
            int c = 0;
            while (k < m && f[k] < lo) k++;
            while (k < m && f[k] < hi) { sum += g[k]; c++; k++; }
            if (c > 0) { fo[count] = pow(2, (double)j / b); go[count] = sum / c; count++; }
            j++;
        }
    } else {
        int j = (int)floor(f[0] / df);
        while (k < m && count < max) {
            double hi = (j + 1) * df, sum = 0;
            int c = 0;
            while (k < m && f[k] < hi) { sum += g[k]; c++; k++; }
            if (c > 0) { fo[count] = (j + 0.5) * df; go[count] = sum / c; count++; }
            j++;
        }
    }
    return count;
}
