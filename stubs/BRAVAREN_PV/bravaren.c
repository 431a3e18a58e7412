/*
 * Stand-in for the native wavelength filter library (BRAVAREN_PV.dll): BRAVARENFilter runs
 * the moving-average, IRI, ride-number, Butterworth, anti-smoothing and detrend filters of
 * the shared engine core (../TGF_PV/common.c) on a profile. Sample interval and cutoffs in
 * metres, as the callers pass them.
 */
#include "../TGF_PV/engine.h"
#include <stdlib.h>

EXPORT int BRAVARENFilter(int numPoints, int startIndex, int stopIndex, float sampleInterval,
                          FilterConditioning *p, const float *elevation, float *filtered, FortranEvent *ev)
{
    const char *src = "BRAVARENFilter";
    if (!p || !elevation || !filtered || startIndex < 0 || stopIndex >= numPoints || stopIndex - startIndex < 2)
        return engine_event(ev, RC_FAILED, 1, src, "Too few points to filter (%d)", stopIndex - startIndex + 1);
    double *z = malloc(numPoints * sizeof *z), *o = malloc(numPoints * sizeof *o);
    for (int i = 0; i < numPoints; i++) z[i] = elevation[i];
    int rc = wavelength_filter(z, startIndex, stopIndex, sampleInterval, p, o);
    if (rc == RC_SUCCESS) {
        for (int i = startIndex; i <= stopIndex; i++) filtered[i] = (float)o[i];
        engine_ok(ev, src);
    } else {
        engine_event(ev, rc, 1, src, "Filter %d/%d cannot run on %d points at interval %g",
                     p->MainFilterType, p->SubFilterType, stopIndex - startIndex + 1, sampleInterval);
    }
    free(z); free(o);
    return rc;
}
