/*
 * Stand-in for the native numerical engine (TGF_PV.dll): must-grind locations from ride
 * quality criteria and the diamond-grinding simulation. The grinder is modelled as a frame on
 * a front and a rear tandem bogie with the cutting head between them: at each point the head
 * cuts down to the line between the bogies (less the head height), and behind the head the
 * bogie rides on the ground surface. Status per sample: 1 none, 2 ground within the maximum
 * depth, 3 over the maximum depth.
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>
#include <string.h>

typedef struct { int NumPasses; int Direction[10]; float HeadHeight[10]; int StartIndex; int StopIndex; } GrindingMethod;
typedef struct { float WheelBase, HeadPosition, TandemSpread, ShortWavelength; } GrinderSetup;
typedef struct { int GrindingOptions[3]; float MaximumGrindingDepth, MinimumGrindingLength, MinimumGrindingGap; } MustGrindSettings;
typedef struct { int IsEnabled; int IndexType; float SegmentLength; float Threshold; } RideQualityForGrind;

enum { ST_NONE = 1, ST_UNDER = 2, ST_OVER = 3 };

static double at(const double *z, int n, double f)
{
    int i = (int)floor(f + 0.5);
    return z[i < 0 ? 0 : i > n - 1 ? n - 1 : i];
}

/* One pass over z[s..e] (metres); wb, ts in metres, hp the head position as a fraction of
 * the wheelbase behind the front bogie (a value over 1 is read as percent). */
static void grind_pass(double *z, int n, double dx, double wb, double hp, double ts, double head,
                       int reverse, int s, int e, double *removed)
{
    if (hp > 1) hp /= 100;
    if (hp <= 0 || hp > 1) hp = 0.5;
    double fr = hp * wb / dx, re = (1 - hp) * wb / dx, half = ts / (2 * dx);
    for (int k = 0; k <= e - s; k++) {
        int i = reverse ? e - k : s + k;
        double f = reverse ? i - fr : i + fr, r = reverse ? i + re : i - re;
        double front = 0.5 * (at(z, n, f - half) + at(z, n, f + half));
        double rear = 0.5 * (at(z, n, r - half) + at(z, n, r + half));
        double cut = front + hp * (rear - front) - head;
        if (z[i] > cut) { removed[i] += z[i] - cut; z[i] = cut; }
    }
}

/* Simulates the grinding areas on each profile in place; head heights in metres, grinder
 * lengths and the maximum depth in millimetres. */
static int grindsimu(float si, int nareas, int n, const GrinderSetup *g, const GrindingMethod *areas,
                     float maxDepth, float *p1, float *p2, unsigned char *status, FortranEvent *ev, const char *src)
{
    if (n < 2 || !(si > 0) || !g || !p1 || (nareas > 0 && !areas))
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad grinding inputs", n);
    double *z = malloc(n * sizeof *z), *rem = malloc(n * sizeof *rem);
    for (int i = 0; i < n; i++) status[i] = ST_NONE;
    for (int c = 0; c < (p2 ? 2 : 1); c++) {
        float *p = c ? p2 : p1;
        for (int i = 0; i < n; i++) { z[i] = p[i]; rem[i] = 0; }
        for (int a = 0; a < nareas; a++) {
            const GrindingMethod *m = &areas[a];
            int s = m->StartIndex < 0 ? 0 : m->StartIndex, e = m->StopIndex > n - 1 ? n - 1 : m->StopIndex;
            if (m->NumPasses < 1 || e <= s) continue;
            for (int k = 0; k < m->NumPasses && k < 10; k++)
                grind_pass(z, n, si, g->WheelBase / 1000.0, g->HeadPosition, g->TandemSpread / 1000.0,
                           m->HeadHeight[k], m->Direction[k] == 2, s, e, rem);
            for (int i = s; i <= e; i++) {
                unsigned char st = (maxDepth > 0 && rem[i] * 1000 > maxDepth) ? ST_OVER : ST_UNDER;
                if (st > status[i]) status[i] = st;
            }
        }
        for (int i = 0; i < n; i++) p[i] = (float)z[i];
    }
    free(z); free(rem);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

EXPORT int grindsimu_1chan_PV4_dlldrv(float si, int nareas, int n, const GrinderSetup *g,
                                      const GrindingMethod *areas, float maxDepth, float *profile,
                                      unsigned char *status, FortranEvent *ev)
{
    return grindsimu(si, nareas, n, g, areas, maxDepth, profile, NULL, status, ev, "grindsimu_1chan_PV4_dlldrv");
}

EXPORT int grindsimu_2chan_PV4_dlldrv(float si, int nareas, int n, const GrinderSetup *g,
                                      const GrindingMethod *areas, float maxDepth, float *p1, float *p2,
                                      unsigned char *status, FortranEvent *ev)
{
    return grindsimu(si, nareas, n, g, areas, maxDepth, p1, p2, status, ev, "grindsimu_2chan_PV4_dlldrv");
}

/* Marks the points that a criterion finds rough: every window (continuous) or segment (fixed)
 * whose index passes the threshold: IRI, HRI and MRI in in/mi, WIM (the mean IRI slope over the
 * window) in m/km, ride number below the threshold. IRI and WIM test each wheel path, HRI, MRI
 * and ride number take both. */
static int mark_rough(const RideQualityForGrind *q, int fixed, int n, float si, int use250,
                      const float *l, const float *r, unsigned char *flag, FortranEvent *ev, const char *src)
{
    if (!q || q->IsEnabled != YES) return RC_SUCCESS;
    int k = (int)floor(q->SegmentLength / si + 0.5);
    if (k < 1 || k > n - 1)
        return engine_event(ev, RC_FAILED, 1, src, "Segment length %g does not fit the profile", q->SegmentLength);
    int idx = q->IndexType == RQ_WIM ? RQ_IRI : q->IndexType, per_path = idx == RQ_IRI;
    double thr = q->IndexType == RQ_WIM ? q->Threshold : q->Threshold / 63.36; /* in/mi to m/km */
    double *v = malloc(n * sizeof *v), *c = malloc((n + 1) * sizeof *c);
    int rc = RC_SUCCESS;
    for (int path = 0; path < (per_path ? 2 : 1) && rc == RC_SUCCESS; path++) {
        int rn;
        rc = ride_steps(idx, n, per_path && path ? r : l, per_path ? NULL : r, si, use250, v, &rn, ev, src);
        if (rc != RC_SUCCESS) break;
        c[0] = c[1] = 0;
        for (int i = 1; i < n; i++) c[i + 1] = c[i] + v[i];
        for (int a = 1; a < n; a += fixed ? k : 1) {
            int b = a + k - 1 > n - 1 ? n - 1 : a + k - 1;
            if (!fixed && b - a + 1 < k) break;
            float x = ride_finish(c[b + 1] - c[a], b - a + 1, rn);
            if (rn ? x < q->Threshold : x > thr)
                for (int i = a - 1; i <= b; i++) flag[i] = 1;
        }
    }
    free(v); free(c);
    return rc;
}

/* Must-grind: the rough points are ground by one forward pass of the grinder on both wheel
 * paths; the points it cuts are the locations. Grinder lengths and the maximum depth in
 * millimetres, minimum length and gap in metres. */
EXPORT int mustgrind_2chan_PV4_dlldrv(int n, float si, int use250, const RideQualityForGrind *shortc,
                                      const RideQualityForGrind *longc, const RideQualityForGrind *fixedi,
                                      const MustGrindSettings *opt, const GrinderSetup *g, const float *p1,
                                      const float *p2, unsigned char *status, FortranEvent *ev)
{
    const char *src = "mustgrind_2chan_PV4_dlldrv";
    if (n < 3 || !(si > 0) || !p1 || !p2 || !opt || !g)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points (%d) or bad inputs", n);
    unsigned char *flag = calloc(n, 1);
    int rc = mark_rough(shortc, 0, n, si, use250, p1, p2, flag, ev, src);
    if (rc == RC_SUCCESS) rc = mark_rough(longc, 0, n, si, use250, p1, p2, flag, ev, src);
    if (rc == RC_SUCCESS) rc = mark_rough(fixedi, 1, n, si, use250, p1, p2, flag, ev, src);
    if (rc == RC_SUCCESS) {
        double *z = malloc(n * sizeof *z), *rem = calloc(n, sizeof *rem), *cut = malloc(n * sizeof *cut);
        for (int c = 0; c < 2; c++) {
            const float *p = c ? p2 : p1;
            for (int i = 0; i < n; i++) { z[i] = p[i]; cut[i] = 0; }
            for (int i = 0; i < n; i++) {
                if (!flag[i]) continue;
                int e = i;
                while (e + 1 < n && flag[e + 1]) e++;
                grind_pass(z, n, si, g->WheelBase / 1000.0, g->HeadPosition, g->TandemSpread / 1000.0, 0, 0, i, e, cut);
                i = e;
            }
            for (int i = 0; i < n; i++) if (cut[i] > rem[i]) rem[i] = cut[i];
        }
        int avoid = opt->GrindingOptions[0] == YES;
        for (int i = 0; i < n; i++) {
            status[i] = ST_NONE;
            if (flag[i] && rem[i] > 0)
                status[i] = (!avoid && opt->MaximumGrindingDepth > 0 && rem[i] * 1000 > opt->MaximumGrindingDepth) ? ST_OVER : ST_UNDER;
        }
        if (opt->GrindingOptions[2] == YES) { /* close gaps shorter than the minimum */
            int gap = (int)floor(opt->MinimumGrindingGap / si + 0.5), last = -1;
            for (int i = 0; i < n; i++)
                if (status[i] != ST_NONE) {
                    if (last >= 0 && i - last - 1 > 0 && i - last - 1 < gap)
                        for (int j = last + 1; j < i; j++) status[j] = ST_UNDER;
                    last = i;
                }
        }
        if (opt->GrindingOptions[1] == YES) { /* lengthen runs shorter than the minimum */
            int len = (int)floor(opt->MinimumGrindingLength / si + 0.5);
            for (int i = 0; i < n; i++) {
                if (status[i] == ST_NONE) continue;
                int e = i;
                while (e + 1 < n && status[e + 1] != ST_NONE) e++;
                int run = e - i + 1;
                if (run < len) {
                    int s0 = i - (len - run) / 2, e0 = s0 + len - 1;
                    if (s0 < 0) { e0 -= s0; s0 = 0; }
                    if (e0 > n - 1) { s0 -= e0 - (n - 1); e0 = n - 1; if (s0 < 0) s0 = 0; }
                    for (int j = s0; j <= e0; j++) if (status[j] == ST_NONE) status[j] = ST_UNDER;
                    e = e0;
                }
                i = e;
            }
        }
        free(z); free(rem); free(cut);
        engine_ok(ev, src);
    }
    free(flag);
    return rc;
}
