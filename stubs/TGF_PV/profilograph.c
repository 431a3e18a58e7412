/*
 * Stand-in for the native numerical engine (TGF_PV.dll): moving straightedge deviations and the
 * profilograph simulation (trace, blanking band, scallops, profile index, bump template).
 * Indices are 0-based, as the callers read them.
 */
#include "engine.h"
#include <math.h>
#include <stdlib.h>

/* Mid-chord deviation of a straightedge of the given length centred on each point
 * (positive above the chord); rms vertical acceleration of that curvature at 80 km/h. */
EXPORT int rse_dlldrv(int n, float si, float length, const float *z, float *dev, float *rms,
                      int *start, int *stop, FortranEvent *ev)
{
    const char *src = "rse_dlldrv";
    int h = si > 0 ? (int)floor(length / (2 * si) + 0.5) : 0;
    if (!z || !(si > 0) || h < 1 || n < 2 * h + 2)
        return engine_event(ev, RC_FAILED, 1, src, "Profile of %d points is too short for a %g straightedge", n, length);
    double v = 80 / 3.6, sum = 0, L = 2 * h * si;
    for (int i = 0; i < n; i++) dev[i] = 0;
    for (int i = h; i < n - h; i++) {
        dev[i] = (float)(z[i] - 0.5 * ((double)z[i - h] + z[i + h]));
        double a = v * v * 8 * dev[i] / (L * L);
        sum += a * a;
    }
    *start = h;
    *stop = n - 1 - h;
    *rms = (float)sqrt(sum / (n - 2 * h));
    engine_ok(ev, src);
    return RC_SUCCESS;
}

/* Profilograph trace: elevation under the sensing wheel less the mean elevation under the
 * support wheels, which stand at plus and minus each offset (metres) from it. */
EXPORT int pgfilt_dll(int inStart, int inEnd, float si, int numOffsets, int arraySize,
                      const float *offsets, const float *input, float *output, int *outStart,
                      int *outStop, FortranEvent *ev)
{
    const char *src = "pgfilt_dll";
    if (!offsets || numOffsets < 1 || !(si > 0) || inStart < 0 || inEnd >= arraySize)
        return engine_event(ev, RC_FAILED, 1, src, "Bad profilograph inputs");
    int *k = malloc(numOffsets * sizeof *k), kmax = 0;
    for (int j = 0; j < numOffsets; j++) {
        k[j] = (int)floor(offsets[j] / si + 0.5);
        if (k[j] > kmax) kmax = k[j];
    }
    int rc = RC_SUCCESS;
    if (inEnd - inStart < 2 * kmax + 1)
        rc = engine_event(ev, RC_FAILED, 1, src, "Profile of %d points is shorter than the profilograph", inEnd - inStart + 1);
    else {
        for (int i = 0; i < arraySize; i++) output[i] = 0;
        for (int i = inStart + kmax; i <= inEnd - kmax; i++) {
            double s = 0;
            for (int j = 0; j < numOffsets; j++) s += (double)input[i - k[j]] + input[i + k[j]];
            output[i] = (float)(input[i] - s / (2 * numOffsets));
        }
        *outStart = inStart + kmax;
        *outStop = inEnd - kmax;
        engine_ok(ev, src);
    }
    free(k);
    return rc;
}

typedef struct { int StartIndex, StopIndex; float StartX, StartY, StopX, StopY, Height; int Type; } DefectStat;
typedef struct { float BlankingBand, MinScallopWidth, MinScallopHeight, ScallopRounding, BumpCutoffHeight, BumpChordLength; } DefectTemplate;
typedef struct { int StartIndex, StopIndex; float UpperBBStart, UpperBBStop, LowerBBStart, LowerBBStop, RawPI, RoundedPI; } LotStat;

#define MAX_DEFECTS 5000

/* Per lot: the blanking band is centred on the least-squares line of the trace (mm); each
 * excursion beyond it (a scallop, bump above or dip below) at least MinScallopWidth long (m)
 * and MinScallopHeight high (mm) adds its height, and its height rounded to ScallopRounding,
 * to the raw and rounded profile index (mm/km). Bumps whose height over the bump-template
 * chord (BumpChordLength m, centred on the peak) reaches BumpCutoffHeight must be ground. */
EXPORT int pgindex_dll(int inStart, int inEnd, float si, const DefectTemplate *t, int numPoints,
                       const float *trace, int numLots, LotStat *lots, int *numDefects,
                       DefectStat *defects, int *numBumps, DefectStat *bumps, FortranEvent *ev)
{
    const char *src = "pgindex_dll";
    if (!t || !trace || !lots || numLots < 1 || !(si > 0) || inStart < 0 || inEnd >= numPoints || inEnd <= inStart)
        return engine_event(ev, RC_FAILED, 1, src, "Bad profilograph statistics inputs");
    int nd = 0, nb = 0, half = (int)floor(t->BumpChordLength / (2 * si) + 0.5);
    for (int l = 0; l < numLots; l++) {
        LotStat *lot = &lots[l];
        int s = lot->StartIndex < inStart ? inStart : lot->StartIndex;
        int e = lot->StopIndex > inEnd ? inEnd : lot->StopIndex;
        if (e <= s) { lot->RawPI = lot->RoundedPI = -1; continue; }
        double a, b, bb = t->BlankingBand / 2, raw = 0, rounded = 0;
        line_fit(trace, s, e, &a, &b);
        lot->UpperBBStart = (float)(a + b * s + bb); lot->UpperBBStop = (float)(a + b * e + bb);
        lot->LowerBBStart = (float)(a + b * s - bb); lot->LowerBBStop = (float)(a + b * e - bb);
        for (int i = s; i <= e; i++) {
            double base = a + b * i, d = trace[i] - base;
            int type = d > bb ? 1 : d < -bb ? 2 : 0;
            if (!type) continue;
            int j = i, peak = i;
            double h = 0;
            while (j <= e && (type == 1 ? trace[j] - (a + b * j) > bb : trace[j] - (a + b * j) < -bb)) {
                double x = fabs(trace[j] - (a + b * j)) - bb;
                if (x > h) { h = x; peak = j; }
                j++;
            }
            /* crossings interpolated between the samples either side of the band */
            double band = type == 1 ? bb : -bb, x0 = i, x1 = j - 1;
            if (i > s) { double p = trace[i - 1] - (a + b * (i - 1)) - band, q = trace[i] - base - band; x0 = i - q / (q - p); }
            if (j <= e) { double p = trace[j - 1] - (a + b * (j - 1)) - band, q = trace[j] - (a + b * j) - band; x1 = j - 1 + p / (p - q); }
            if ((x1 - x0) * si >= t->MinScallopWidth && h >= t->MinScallopHeight) {
                double r = t->ScallopRounding > 0 ? floor(h / t->ScallopRounding + 0.5) * t->ScallopRounding : h;
                raw += h; rounded += r;
                if (nd < MAX_DEFECTS) {
                    DefectStat *d0 = &defects[nd++];
                    d0->StartIndex = i; d0->StopIndex = j - 1;
                    d0->StartX = (float)(x0 * si); d0->StopX = (float)(x1 * si);
                    d0->StartY = (float)(a + b * x0 + band); d0->StopY = (float)(a + b * x1 + band);
                    d0->Height = (float)h; d0->Type = type;
                }
                if (type == 1 && half > 0 && nb < MAX_DEFECTS) {
                    int p0 = peak - half < inStart ? inStart : peak - half, p1 = peak + half > inEnd ? inEnd : peak + half;
                    double chord = 0.5 * ((double)trace[p0] + trace[p1]), bh = trace[peak] - chord;
                    if (bh >= t->BumpCutoffHeight) {
                        DefectStat *d1 = &bumps[nb++];
                        d1->StartIndex = p0; d1->StopIndex = p1;
                        d1->StartX = (float)(p0 * si); d1->StopX = (float)(p1 * si);
                        d1->StartY = trace[p0]; d1->StopY = trace[p1];
                        d1->Height = (float)bh; d1->Type = 1;
                    }
                }
            }
            i = j - 1;
        }
        double km = (e - s) * si / 1000.0;
        lot->RawPI = (float)(raw / km);
        lot->RoundedPI = (float)(rounded / km);
    }
    *numDefects = nd;
    *numBumps = nb;
    engine_ok(ev, src);
    return RC_SUCCESS;
}
