/*
 * Stand-in for the native numerical engine (TGF_PV.dll and BRAVAREN_PV.dll) that the
 * analyses call through P/Invoke. Written from the declarations and callers in
 * ZaldaTix.Common; every entry point computes its result with public standard methods.
 * This header holds the shared types and helpers of the stand-in.
 */
#ifndef ENGINE_H
#define ENGINE_H

#include <stddef.h>

/* StdCall in the declarations: the platform convention on x86-64 and Arm, stdcall on x86. */
#if defined(__i386__)
#define EXPORT __attribute__((stdcall, visibility("default")))
#else
#define EXPORT __attribute__((visibility("default")))
#endif

/* ZaldaTix.Common.FortranEvent: two 256-byte ANSI buffers, Number, Type. */
typedef struct {
    char Description[256];
    char Source[256];
    int Number;
    int Type; /* EventLogger.eEventType: 0 None, 1 Critical, 2 Warning, 3 Information */
} FortranEvent;

/* FortranReturnValue and eLORDATIXYesNo codes. */
enum { RC_SUCCESS = 1, RC_CANCELED = 2, RC_FAILED = 3, RC_WARNING = 5 };
enum { YES = 1, NO = 2 };

/* RideQualityIndex */
enum { RQ_IRI = 1, RQ_PTRN = 2, RQ_RN = 3, RQ_HRI = 4, RQ_MRI = 5, RQ_RN2 = 6,
       RQ_HRI_IRI = 7, RQ_MRI_IRI = 8, RQ_WIM = 9 };

/* Filters.NativeMethods.FilterConditioning */
typedef struct {
    int MainFilterType;  /* 1 MovingAverage, 2 IRI, 3 RN, 4 Butterworth, 5 AntiSmoothing, 6 Detrend */
    int SubFilterType;   /* 1 Bandpass, 2 Lowpass, 3 Highpass */
    int OutputType;      /* 1 Elevation, 2 Slope */
    int Apply250mmFilter;
    float InitializationBaseLength;
    float LongWavelengthCutoff;  /* units of the sample interval (metres) */
    float ShortWavelengthCutoff;
    float Velocity;              /* km/h */
    float PowerWeighting;
    int OutputStartIndex;
    int OutputStopIndex;
} FilterConditioning;

/* Fills the event and returns code. */
int engine_event(FortranEvent *ev, int code, int type, const char *source, const char *fmt, ...);
void engine_ok(FortranEvent *ev, const char *source);

/* Centered moving average over k points (odd), shrinking windows at the ends. */
void moving_average(const double *x, int n, int k, double *out);
int points_for(double length, double dx);

/* Quarter-car response: slope states of the IRI model (or RN filter when rn != 0). For every
 * step i (1..n-1) out[i] is the filtered slope for the step ending at point i; out[0] = out[1].
 * dx is in the units of z, dx_m the same interval in metres, v the speed in km/h (0: 80). */
void qcar_response(const double *z, int n, double dx, double dx_m, double v, double *out);
void rn_response(const double *z, int n, double dx, double dx_m, double *out);

/* Per-step ride index values (ride.c): rectified IRI slope x 1000, or squared ride-number slope
 * when *rn is set; r is the second profile or NULL. ride_finish turns a sum of count steps
 * into the index (-1 when count is 0). */
int ride_steps(int idx, int n, const float *l, const float *r, float si, int use250, double *v,
               int *rn, FortranEvent *ev, const char *src);
float ride_finish(double sum, long count, int rn);

/* Butterworth filter, zero phase (forward and backward), cutoff in cycles per sample. */
void butterworth(double *x, int n, int order, double fc, int highpass);

/* Least-squares line y = a + b*i over x[s..e]. */
void line_fit(const float *x, int s, int e, double *a, double *b);

/* Wavelength filter core shared by BRAVARENFilter and the cross-correlation: filters
 * z[s..e] into out[s..e] (dx and cutoffs in metres), sets the valid range in p. */
int wavelength_filter(const double *z, int s, int e, double dx, FilterConditioning *p, double *out);

/* Periodogram PSD of x (n points) into one-sided lines; returns line count, f and g allocated. */
int psd_lines(const double *x, int n, double dx, double **f, double **g);
/* Band-averages lines into 1/b octave bands (b > 0) or bands of width df; returns count. */
int psd_bands(const double *f, const double *g, int m, int b, double df, double *fo, double *go, int max);

#endif
