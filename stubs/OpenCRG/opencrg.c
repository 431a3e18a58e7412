/*
 * Stand-in for the OpenCRG road-surface library (OpenCRG.dll / libOpenCRG.so), with only the
 * entry points that 018's CrgApi calls: load a CRG file, its U (along the reference line) and V
 * (across it) ranges and increments, and the elevation z at (u, v) through a contact point.
 * It reads the file's text header ($ROAD_CRG settings, $KD_Definition channels "D:reference
 * line u" and "D:long section at v = X") and its data after "$$$$" as ASCII numbers: fixed
 * fields of 10 (LRFI) or 20 (LDFI) characters, or whitespace-separated. z between grid points is
 * interpolated bilinearly; NaN samples and points outside the grid (border mode 0) give no value.
 * Returns: data set id > 0 (0 = failure), contact point id >= 0 (-1 = failure), queries 1 = ok.
 */
#include <ctype.h>
#include <math.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define EXPORT __attribute__((visibility("default")))
#define MAX_SETS 64

typedef struct {
    int used, nu, nv;
    double uMin, uInc, vMin, vInc;
    float *z; /* nu * nv, u-major */
} DataSet;

typedef struct { int used, set, borderU, borderV; } ContactPoint;

static DataSet sets[MAX_SETS + 1];
static ContactPoint points[MAX_SETS];

static double setting(const char *line, const char *name, double current)
{
    size_t n = strlen(name);
    while (isspace((unsigned char)*line)) line++;
    if (strncasecmp(line, name, n) != 0) return current;
    line += n;
    while (isspace((unsigned char)*line)) line++;
    return *line == '=' ? strtod(line + 1, NULL) : current;
}

EXPORT int crgLoaderReadFile(const char *filename)
{
    FILE *f = fopen(filename, "rb");
    if (!f) return 0;
    int id = 1;
    while (id <= MAX_SETS && sets[id].used) id++;
    if (id > MAX_SETS) { fclose(f); return 0; }

    char line[4096];
    double startU = 0, endU = NAN, incU = NAN, vRight = NAN, vLeft = NAN, incV = NAN;
    int width = 0, nch = 0, uChannel = -1, nv = 0, cap = 0, count = 0, inData = 0;
    double vAt[1024];
    int vChannel[1024];
    double *values = NULL;

    while (fgets(line, sizeof line, f)) {
        if (!inData) {
            if (strncmp(line, "$$$$", 4) == 0) { inData = 1; continue; }
            char *bang = strchr(line, '!');
            if (bang) *bang = 0;
            startU = setting(line, "REFERENCE_LINE_START_U", startU);
            endU = setting(line, "REFERENCE_LINE_END_U", endU);
            incU = setting(line, "REFERENCE_LINE_INCREMENT", incU);
            vRight = setting(line, "LONG_SECTION_V_RIGHT", vRight);
            vLeft = setting(line, "LONG_SECTION_V_LEFT", vLeft);
            incV = setting(line, "LONG_SECTION_V_INCREMENT", incV);
            if (strncasecmp(line, "#:LRFI", 6) == 0) width = 10;
            if (strncasecmp(line, "#:LDFI", 6) == 0) width = 20;
            if (strncasecmp(line, "D:", 2) == 0) {
                if (strncasecmp(line + 2, "reference line u", 16) == 0) uChannel = nch;
                else if (strncasecmp(line + 2, "long section", 12) == 0 && nv < 1024) {
                    char *eq = strchr(line, '=');
                    vAt[nv] = eq ? strtod(eq + 1, NULL) : NAN;
                    vChannel[nv++] = nch;
                }
                nch++;
            }
            continue;
        }
        /* Data: one number per field. */
        size_t len = strcspn(line, "\r\n");
        line[len] = 0;
        char *p = line;
        while (*p) {
            char field[64], *end;
            if (width) {
                size_t take = strlen(p) < (size_t)width ? strlen(p) : (size_t)width;
                memcpy(field, p, take); field[take] = 0; p += take;
            } else {
                while (isspace((unsigned char)*p)) p++;
                if (!*p) break;
                size_t take = strcspn(p, " \t");
                if (take > 63) take = 63;
                memcpy(field, p, take); field[take] = 0; p += take;
            }
            double value = strtod(field, &end);
            if (end == field) { while (isspace((unsigned char)*end)) end++; if (!*end) continue; value = NAN; }
            if (count == cap) {
                cap = cap ? cap * 2 : 4096;
                double *grown = realloc(values, cap * sizeof *values);
                if (!grown) { free(values); fclose(f); return 0; }
                values = grown;
            }
            values[count++] = value;
        }
    }
    fclose(f);

    if (nch == 0 || nv == 0 || count < 2 * nch) { free(values); return 0; }
    int nu = count / nch;
    DataSet *d = &sets[id];
    d->nu = nu;
    d->nv = nv;
    if (uChannel >= 0) {
        d->uMin = values[uChannel];
        d->uInc = (values[(nu - 1) * nch + uChannel] - d->uMin) / (nu - 1);
    } else {
        d->uMin = startU;
        d->uInc = !isnan(incU) ? incU : (!isnan(endU) ? (endU - startU) / (nu - 1) : NAN);
    }
    if (!isnan(vAt[0])) {
        d->vMin = vAt[0];
        d->vInc = nv > 1 ? (vAt[nv - 1] - vAt[0]) / (nv - 1) : (isnan(incV) ? 1 : incV);
    } else {
        d->vMin = vRight;
        d->vInc = !isnan(incV) ? incV : (nv > 1 ? (vLeft - vRight) / (nv - 1) : 1);
    }
    if (isnan(d->uInc) || d->uInc <= 0 || isnan(d->vMin) || isnan(d->vInc) || d->vInc <= 0) { free(values); return 0; }

    d->z = malloc((size_t)nu * nv * sizeof *d->z);
    if (!d->z) { free(values); return 0; }
    for (int i = 0; i < nu; i++)
        for (int j = 0; j < nv; j++)
            d->z[(size_t)i * nv + j] = (float)values[(size_t)i * nch + vChannel[j]];
    free(values);
    d->used = 1;
    return id;
}

static DataSet *dataSet(int id) { return id > 0 && id <= MAX_SETS && sets[id].used ? &sets[id] : NULL; }

EXPORT int crgDataSetRelease(int id)
{
    DataSet *d = dataSet(id);
    if (!d) return -1;
    free(d->z);
    memset(d, 0, sizeof *d);
    return 0;
}

EXPORT int crgDataSetGetIncrements(int id, double *uInc, double *vInc)
{
    DataSet *d = dataSet(id);
    if (!d) return 0;
    *uInc = d->uInc; *vInc = d->vInc;
    return 1;
}

EXPORT int crgDataSetGetURange(int id, double *uMin, double *uMax)
{
    DataSet *d = dataSet(id);
    if (!d) return 0;
    *uMin = d->uMin; *uMax = d->uMin + d->uInc * (d->nu - 1);
    return 1;
}

EXPORT int crgDataSetGetVRange(int id, double *vMin, double *vMax)
{
    DataSet *d = dataSet(id);
    if (!d) return 0;
    *vMin = d->vMin; *vMax = d->vMin + d->vInc * (d->nv - 1);
    return 1;
}

EXPORT int crgContactPointCreate(int id)
{
    if (!dataSet(id)) return -1;
    for (int cp = 0; cp < MAX_SETS; cp++)
        if (!points[cp].used) { points[cp] = (ContactPoint){ 1, id, 0, 0 }; return cp; }
    return -1;
}

EXPORT int crgContactPointDelete(int cp)
{
    if (cp < 0 || cp >= MAX_SETS || !points[cp].used) return 0;
    points[cp].used = 0;
    return 1;
}

/* Options: 1 = border mode in U, 2 = border mode in V; 0 = none (outside is an error), any
 * other mode keeps the border value. */
EXPORT int crgContactPointOptionSetInt(int cp, int option, int value)
{
    if (cp < 0 || cp >= MAX_SETS || !points[cp].used) return 0;
    if (option == 1) points[cp].borderU = value;
    else if (option == 2) points[cp].borderV = value;
    else return 0;
    return 1;
}

/* The grid position of x along an axis, or -1 when it is outside and the border mode is none. */
static double gridIndex(double x, double min, double inc, int n, int border)
{
    double f = (x - min) / inc;
    if (f < -1e-9 || f > n - 1 + 1e-9) {
        if (border == 0) return -1;
        f = f < 0 ? 0 : n - 1;
    }
    if (fabs(f - round(f)) < 1e-6) f = round(f); /* a grid point, despite rounding */
    return f < 0 ? 0 : (f > n - 1 ? n - 1 : f);
}

EXPORT int crgEvaluv2z(int cp, double u, double v, double *z)
{
    if (cp < 0 || cp >= MAX_SETS || !points[cp].used) return 0;
    DataSet *d = dataSet(points[cp].set);
    if (!d) return 0;
    double fu = gridIndex(u, d->uMin, d->uInc, d->nu, points[cp].borderU);
    double fv = gridIndex(v, d->vMin, d->vInc, d->nv, points[cp].borderV);
    if (fu < 0 || fv < 0) return 0;
    int i = (int)fu, j = (int)fv;
    int i1 = i + 1 < d->nu ? i + 1 : i, j1 = j + 1 < d->nv ? j + 1 : j;
    double a = fu - i, b = fv - j;
    const float *g = d->z;
    double weights[4] = { (1 - a) * (1 - b), (1 - a) * b, a * (1 - b), a * b };
    float corners[4] = { g[(size_t)i * d->nv + j], g[(size_t)i * d->nv + j1], g[(size_t)i1 * d->nv + j], g[(size_t)i1 * d->nv + j1] };
    double value = 0;
    for (int k = 0; k < 4; k++)
        if (weights[k] > 0) value += weights[k] * corners[k]; /* a NaN corner with no weight is left out */
    if (isnan(value)) return 0;
    *z = value;
    return 1;
}
