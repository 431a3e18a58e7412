/*
 * Stand-in for the native numerical engine (TGF_PV.dll): faulting at joints, joint detection
 * in one profile, and curl and warp pseudo strain gradients of the slabs between joints
 * (Westergaard's curled slab strip on a dense liquid foundation fitted to each slab).
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>
#include <string.h>

/* Least-squares line through z at x in [a, b] (metres) evaluated at x0; 0 points: NAN. */
static double side_level(const float *z, int n, double dx, double a, double b, double x0)
{
    double s = 0, sx = 0, sy = 0, sxx = 0, sxy = 0;
    int i0 = (int)ceil(a / dx), i1 = (int)floor(b / dx);
    for (int i = i0 < 0 ? 0 : i0; i <= i1 && i < n; i++) {
        double x = i * dx - x0;
        s++; sx += x; sy += z[i]; sxx += x * x; sxy += x * z[i];
    }
    if (s == 0) return NAN;
    double d = s * sxx - sx * sx;
    if (s < 2 || fabs(d) < 1e-12) return sy / s;
    return (sy * sxx - sx * sxy) / d;
}

/* Faulting (mm) at each joint: the approach slab level less the leave slab level, each the
 * least-squares line over 0.3 m beyond a guard of the joint window (cm) on its side,
 * extrapolated to the joint. Locations in metres from the first point. */
EXPORT int joint_fault_dlldrv(int n, int nJoints, float si, float window, const float *z,
                              const double *loc, float *fault, FortranEvent *ev)
{
    const char *src = "joint_fault_dlldrv";
    if (n < 4 || !(si > 0) || !z || (nJoints > 0 && (!loc || !fault)))
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad inputs", n);
    double g = window > 0 ? window / 100.0 : si;
    for (int j = 0; j < nJoints; j++) {
        double x = loc[j];
        double up = side_level(z, n, si, x - g - 0.3, x - g, x), down = side_level(z, n, si, x + g, x + g + 0.3, x);
        fault[j] = (isnan(up) || isnan(down)) ? 0.0f : (float)(up - down);
    }
    engine_ok(ev, src);
    return RC_SUCCESS;
}

typedef struct { int JointIDMethod; int UseSkewedJoints; float JointSpacing; float unused; } JointIDSettings;

typedef struct { int i; double r; } candidate;

static int by_depth(const void *a, const void *b)
{
    double x = ((const candidate *)a)->r, y = ((const candidate *)b)->r;
    return x < y ? -1 : x > y;
}

static int by_index(const void *a, const void *b)
{
    return ((const candidate *)a)->i - ((const candidate *)b)->i;
}

static int cmp_double(const void *a, const void *b)
{
    double x = *(const double *)a, y = *(const double *)b;
    return x < y ? -1 : x > y;
}

/* Joints are the narrow dips of the profile below its 0.3 m moving average (0.6 m for skewed
 * joints): local minima deeper than k robust standard deviations (k = 4, cumulative pattern 3,
 * SMK 5), at least the window apart, deepest first. With a nominal spacing, a
 * dip off the spacing pattern (more than a quarter spacing from a multiple of it after the
 * last joint) is a crack. Outputs: note and location (m) of the k-th joint in slot k. */
EXPORT int joint_id_OneChannel_dlldrv(float si, int n, const float *z, int *note, double *loc,
                                      const JointIDSettings *set, FortranEvent *ev)
{
    const char *src = "joint_id_OneChannel_dlldrv";
    if (n < 5 || !(si > 0) || !z || !note || !loc || !set)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad inputs", n);
    double *x = malloc(n * sizeof *x), *m = malloc(n * sizeof *m), *a = malloc(n * sizeof *a);
    candidate *c = malloc(n * sizeof *c);
    for (int i = 0; i < n; i++) x[i] = z[i];
    int w = points_for(set->UseSkewedJoints == YES ? 0.6 : 0.3, si);
    if (w < 3) w = 3;
    moving_average(x, n, w, m);
    for (int i = 0; i < n; i++) { x[i] -= m[i]; a[i] = x[i]; }
    qsort(a, n, sizeof *a, cmp_double);
    double med = a[n / 2];
    for (int i = 0; i < n; i++) a[i] = fabs(x[i] - med);
    qsort(a, n, sizeof *a, cmp_double);
    double sigma = 1.4826 * a[n / 2];
    double k = set->JointIDMethod == 2 ? 3 : set->JointIDMethod == 3 ? 5 : 4;
    int nc = 0;
    for (int i = 1; i < n - 1; i++)
        if (x[i] < med - k * sigma && x[i] < -1e-9 && x[i] <= x[i - 1] && x[i] < x[i + 1]) { c[nc].i = i; c[nc].r = x[i]; nc++; }
    qsort(c, nc, sizeof *c, by_depth);
    double spacing = set->JointSpacing > 0 ? set->JointSpacing : 0;
    int sep = w, na = 0;
    for (int j = 0; j < nc; j++) {
        int ok = 1;
        for (int q = 0; q < na && ok; q++) ok = abs(c[q].i - c[j].i) >= sep;
        if (ok) c[na++] = c[j];
    }
    qsort(c, na, sizeof *c, by_index);
    for (int i = 0; i < n; i++) { note[i] = 0; loc[i] = 0; }
    double last = -1;
    for (int j = 0; j < na; j++) {
        int i = c[j].i;
        double den = x[i - 1] - 2 * x[i] + x[i + 1], d = den != 0 ? 0.5 * (x[i - 1] - x[i + 1]) / den : 0;
        if (d > 0.5) d = 0.5;
        if (d < -0.5) d = -0.5;
        loc[j] = (i + d) * si;
        note[j] = 1;
        if (spacing > 0 && last >= 0) {
            double q = (loc[j] - last) / spacing;
            if (floor(q + 0.5) < 1 || fabs(q - floor(q + 0.5)) > 0.25) note[j] = 2;
        }
        if (note[j] == 1) last = loc[j];
    }
    free(x); free(m); free(a); free(c);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

typedef struct { float PccThickness, PccModulus, PccPoissonRatio, KValue; } SiteInfo;

/* Deflection of a slab strip of length L (free ends, dense liquid foundation with radius of
 * relative stiffness ell) for a unit free thermal curvature, at u from the slab centre. */
static double curl_shape(double u, double L, double ell)
{
    if (!(ell > 0) || !isfinite(ell)) return 0.5 * u * u;
    double beta = 1 / (sqrt(2.0) * ell), u0 = beta * L / 2;
    double ch = cosh(u0), sh = sinh(u0), co = cos(u0), si = sin(u0);
    /* w = A cosh cos + B sinh sin; w''(L/2) = 1 and w'''(L/2) = 0 */
    double a11 = -2 * beta * beta * sh * si, a12 = 2 * beta * beta * ch * co;
    double a21 = -2 * beta * beta * beta * (ch * si + sh * co), a22 = 2 * beta * beta * beta * (sh * co - ch * si);
    double det = a11 * a22 - a12 * a21;
    if (fabs(det) < 1e-300) return 0.5 * u * u;
    double A = a22 / det, B = -a21 / det, v = beta * u;
    return A * cosh(v) * cos(v) + B * sinh(v) * sin(v);
}

/* Per slab: the profile (mm) between the joints, less the joint range (mm) at each end, fitted
 * by level + tilt + s * curl shape; s is the free curvature (1/m), the pseudo radius 1/s (m)
 * and the pseudo strain gradient -s / (1 + Poisson) in microstrain per metre (upward curl is
 * negative). Joint locations in metres from the first point. Returns 1, or 9999 when a slab
 * has too few points (its error code 1). */
EXPORT int TGF_2GCI_PV4_dlldrv(int n, int nJoints, float si, float sync, float range, const SiteInfo *site,
                               const float *z, const float *joints, float *radius, float *gradient,
                               int *err, FortranEvent *ev)
{
    const char *src = "TGF_2GCI_PV4_dlldrv";
    (void)sync;
    if (n < 5 || !(si > 0) || !z || !joints || !site || nJoints < 2)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or joints (%d)", n, nJoints);
    double E = site->PccModulus, h = site->PccThickness, nu = site->PccPoissonRatio, kv = site->KValue;
    double ell = (E > 0 && h > 0 && kv > 0 && nu < 1) ? pow(E * h * h * h / (12 * (1 - nu * nu) * kv), 0.25) * 0.0254 : INFINITY;
    int warn = 0;
    for (int s = 0; s < nJoints - 1; s++) {
        double j0 = joints[s], j1 = joints[s + 1], L = j1 - j0, c = 0.5 * (j0 + j1), g = range / 1000.0;
        double m[3][4] = {{0}};
        int cnt = 0;
        for (int i = (int)ceil((j0 + g) / si); i <= (int)floor((j1 - g) / si) && i < n; i++) {
            if (i < 0) continue;
            double u = i * si - c, f[3] = {1, u, curl_shape(u, L, ell)}, y = z[i] / 1000.0;
            for (int r = 0; r < 3; r++) { for (int q = 0; q < 3; q++) m[r][q] += f[r] * f[q]; m[r][3] += f[r] * y; }
            cnt++;
        }
        radius[s] = gradient[s] = 0;
        err[s] = 1;
        if (cnt < 5 || L <= 2 * g) { warn = 1; continue; }
        for (int col = 0; col < 3; col++) {
            int p = col;
            for (int r = col + 1; r < 3; r++) if (fabs(m[r][col]) > fabs(m[p][col])) p = r;
            for (int q = 0; q < 4; q++) { double t = m[col][q]; m[col][q] = m[p][q]; m[p][q] = t; }
            if (fabs(m[col][col]) < 1e-300) break;
            for (int r = 0; r < 3; r++) {
                if (r == col) continue;
                double f = m[r][col] / m[col][col];
                for (int q = col; q < 4; q++) m[r][q] -= f * m[col][q];
            }
        }
        if (fabs(m[2][2]) < 1e-300) { warn = 1; continue; }
        double k = m[2][3] / m[2][2];
        radius[s] = k != 0 ? (float)(1 / k) : 0;
        gradient[s] = (float)(-k / (1 + nu) * 1e6);
        err[s] = 0;
    }
    if (warn) {
        engine_event(ev, 9999, 2, src, "Some slabs had too few points for the curve fit");
        return 9999;
    }
    engine_ok(ev, src);
    return RC_SUCCESS;
}
