/*
 * Stand-in for the native numerical engine (TGF_PV.dll): precision and bias of repeat runs
 * against a reference (ASTM E950 classes), and the cross-correlation of two profiles used by
 * profiler certification and APS (correlation = shape x roughness agreement, in percent).
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>
#include <string.h>

#define PB_POINTS 1057
#define PB_RUNS 10

static int e950_class(double v, double c1, double c2, double c3)
{
    return v <= c1 ? 1 : v <= c2 ? 2 : v <= c3 ? 3 : 4;
}

/* Runs (metres) are the non-zero blocks; each run and the reference are taken about their own
 * mean. Precision: mean over points of the standard deviation of the runs; bias: mean over
 * points of the absolute difference between the run average and the reference; both in mm. */
EXPORT int pcbia_dlldrv(const float data[PB_RUNS][PB_POINTS], const float *basis, float *precision,
                        float *bias, int *classPrec, int *classBias, FortranEvent *ev)
{
    const char *src = "pcbia_dlldrv";
    double mean[PB_RUNS], rmean = 0;
    int runs[PB_RUNS], nr = 0;
    if (!data || !basis) return engine_event(ev, RC_FAILED, 1, src, "No reference profile");
    for (int r = 0; r < PB_RUNS; r++) {
        int used = 0;
        mean[r] = 0;
        for (int i = 0; i < PB_POINTS; i++) { mean[r] += data[r][i]; used |= data[r][i] != 0; }
        mean[r] /= PB_POINTS;
        if (used) runs[nr++] = r;
    }
    if (nr < 2) return engine_event(ev, RC_FAILED, 1, src, "At least two repeat runs are needed (%d given)", nr);
    for (int i = 0; i < PB_POINTS; i++) rmean += basis[i];
    rmean /= PB_POINTS;
    double sp = 0, sb = 0;
    for (int i = 0; i < PB_POINTS; i++) {
        double avg = 0, var = 0;
        for (int k = 0; k < nr; k++) avg += data[runs[k]][i] - mean[runs[k]];
        avg /= nr;
        for (int k = 0; k < nr; k++) { double d = data[runs[k]][i] - mean[runs[k]] - avg; var += d * d; }
        sp += sqrt(var / (nr - 1));
        sb += fabs(avg - (basis[i] - rmean));
    }
    *precision = (float)(1000 * sp / PB_POINTS);
    *bias = (float)(1000 * sb / PB_POINTS);
    *classPrec = e950_class(*precision, 0.38, 0.76, 2.5);
    *classBias = e950_class(*bias, 1.25, 2.5, 6.25);
    engine_ok(ev, src);
    return RC_SUCCESS;
}

typedef struct {
    int CalledByAPS, ReturnFilteredProfiles, UseDecimation, DecimationFactor, AdjustSampleInterval;
    float MaxAdjustment;
    int UsePadding, UseUpsampling, MaxCorrelationIndex;
    float MaxOffset, NormalizedSampleInterval, AdjustedSampleInterval, CorrelationLevel, ShapeCoefficient,
        RoughnessCoefficient, OptimalDistanceOffset, BasisIRI, CandidateIRI, IRIPercentDifference;
} CCInfo;

typedef struct {
    int ProfileStartIndex, ProfileStopIndex, FilterStartIndex, FilterStopIndex;
    float SampleInterval;
    FilterConditioning FilterSettings;
} CCProfileInfo;

/* Filters one profile's section (feet; filter lengths in metres as for the wavelength filter)
 * and gives its IRI in m/km. Returns the filtered section in *out (length *m). */
static int cc_prepare(int n, const float *z, CCProfileInfo *p, double **out, int *m, float *iri)
{
    int s = p->ProfileStartIndex < 0 ? 0 : p->ProfileStartIndex;
    int e = p->ProfileStopIndex > n - 1 || p->ProfileStopIndex < s ? n - 1 : p->ProfileStopIndex;
    double dx = p->SampleInterval, dxm = dx * 0.3048;
    if (!z || !(dx > 0) || e - s < 10) return RC_FAILED;
    double *w = malloc(n * sizeof *w), *f = malloc(n * sizeof *f), *q = malloc(n * sizeof *q);
    for (int i = 0; i < n; i++) w[i] = z[i];
    int rc = wavelength_filter(w, s, e, dxm, &p->FilterSettings, f);
    if (rc == RC_SUCCESS) {
        p->ProfileStartIndex = s;
        p->ProfileStopIndex = e;
        p->FilterStartIndex = p->FilterSettings.OutputStartIndex;
        p->FilterStopIndex = p->FilterSettings.OutputStopIndex;
        *m = p->FilterStopIndex - p->FilterStartIndex + 1;
        *out = malloc(*m * sizeof **out);
        memcpy(*out, f + p->FilterStartIndex, *m * sizeof **out);
        qcar_response(w + s, e - s + 1, dx, dxm, 80, q);
        double sum = 0;
        for (int i = 1; i <= e - s; i++) sum += fabs(q[i]);
        *iri = (float)(1000 * sum / (e - s));
    }
    free(w); free(f); free(q);
    return rc;
}

/* Correlation of basis b and test t (same interval) with t shifted by d samples: shape is the
 * normalised cross product, roughness the ratio of the smaller to the larger RMS. Needs an
 * overlap of half the shorter profile; returns 0 when there is none. */
static int cc_at(const double *b, int mb, const double *t, int mt, int d, double *shape, double *rough)
{
    int lo = d < 0 ? -d : 0, hi = mb < mt - d ? mb : mt - d;
    if (hi - lo < (mb < mt ? mb : mt) / 2 || hi - lo < 2) return 0;
    double spp = 0, sqq = 0, spq = 0;
    for (int i = lo; i < hi; i++) { spp += b[i] * b[i]; sqq += t[i + d] * t[i + d]; spq += b[i] * t[i + d]; }
    if (spp <= 0 || sqq <= 0) { *shape = spp == sqq ? 1 : 0; *rough = spp == sqq ? 1 : 0; return 1; }
    *shape = spq / sqrt(spp * sqq);
    *rough = sqrt((spp < sqq ? spp : sqq) / (spp > sqq ? spp : sqq));
    return 1;
}

/* Cross-correlation at every offset within MaxOffset (feet, as the intervals; offsets, adjusted
 * and normalised intervals out in feet; an offset is where the test's first point lies on the
 * basis, as APS sets it as the test file's distance offset), the test
 * profile resampled to the basis interval (scaled within MaxAdjustment percent when asked,
 * every DecimationFactor-th point when decimating). Returns 1 (Yes) on success, 2 (No). */
EXPORT int ccfunc_pv4(int nRef, int nTest, int *nOut, const float *ref, const float *test, CCInfo *info,
                      CCProfileInfo *prof, float *corr, float *offs, float *outRef, float *outTest, FortranEvent *ev)
{
    const char *src = "ccfunc_pv4";
    double *b = NULL, *t = NULL;
    int mb, mt;
    float iriB, iriT;
    *nOut = 0;
    if (!info || !prof || cc_prepare(nRef, ref, &prof[0], &b, &mb, &iriB) != RC_SUCCESS ||
        cc_prepare(nTest, test, &prof[1], &t, &mt, &iriT) != RC_SUCCESS) {
        free(b);
        return engine_event(ev, NO, 1, src, "Profiles too short or filter failed");
    }
    for (int i = 0; i < mb; i++) outRef[i] = (float)b[i];
    for (int i = 0; i < mt; i++) outTest[i] = (float)t[i];
    double dx0 = prof[0].SampleInterval, dx1 = prof[1].SampleInterval;
    int dec = info->UseDecimation == YES && info->DecimationFactor > 1 ? info->DecimationFactor : 1;
    int steps = info->AdjustSampleInterval == YES && info->MaxAdjustment > 0 ? 10 : 0;
    double step = dx0 * dec, best = -1e30, bestScale = 1;
    int M = (int)floor(info->MaxOffset / step + 0.5);
    if (M < 0) M = 0;
    int nb = (mb + dec - 1) / dec;
    double *bd = malloc(nb * sizeof *bd), *td = malloc((size_t)(2 * mt * dx1 / step + 2) * sizeof *td);
    for (int i = 0; i < nb; i++) bd[i] = b[i * dec];
    for (int pass = 0; pass < 2; pass++)
        for (int a = -steps; a <= steps; a++) {
            double scale = pass ? bestScale : 1 + a * info->MaxAdjustment / 100.0 / (steps ? steps : 1);
            if (scale < 0.5) scale = 0.5;
            if (scale > 2) scale = 2;
            /* test resampled: sample j at distance j*step, test interval dx1*scale */
            int nt = (int)floor((mt - 1) * dx1 * scale / step) + 1;
            for (int j = 0; j < nt; j++) {
                double f = j * step / (dx1 * scale);
                int k = (int)f;
                td[j] = k + 1 < mt ? t[k] + (f - k) * (t[k + 1] - t[k]) : t[mt - 1];
            }
            int count = 0;
            for (int d = -M; d <= M && count < 10000; d++) {
                double sh, ro;
                if (!cc_at(bd, nb, td, nt, d, &sh, &ro)) continue;
                double c = 100 * sh * ro;
                if (pass) {
                    corr[count] = (float)c;
                    offs[count] = (float)(-d * step);
                    if (c > info->CorrelationLevel || count == 0) {
                        info->CorrelationLevel = (float)c;
                        info->MaxCorrelationIndex = count;
                        info->ShapeCoefficient = (float)sh;
                        info->RoughnessCoefficient = (float)ro;
                        info->OptimalDistanceOffset = offs[count];
                    }
                } else if (c > best) { best = c; bestScale = scale; }
                count++;
            }
            if (pass) { *nOut = count; break; }
        }
    info->NormalizedSampleInterval = (float)step;
    info->AdjustedSampleInterval = (float)(dx1 * bestScale);
    info->BasisIRI = iriB;
    info->CandidateIRI = iriT;
    info->IRIPercentDifference = iriB > 0 ? (float)(100 * fabs(iriT - iriB) / iriB) : 0;
    free(b); free(t); free(bd); free(td);
    if (*nOut == 0) return engine_event(ev, NO, 1, src, "No offset with enough overlap");
    engine_ok(ev, src);
    return YES;
}
