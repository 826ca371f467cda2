/* Stand-in for the native sphere best-fit library (SphereBestFit.dll) that 076's Geometrics calls
   through GELMathDef.GEL_Sphere: the least-squares sphere through the points (the linear fit of
   x²+y²+z² = 2ax+2by+2cz+d), its radius, each point's radial deviation, the form error (largest
   less smallest deviation) and sigma (standard deviation of the deviations). Built by gcc under
   that file name beside the programs that calibrate. */
#include <math.h>

#pragma pack(push, 1)
typedef struct { double x, y, z, dev; } T3DPoint;
typedef struct {
    double x, y, z, s1, s2, s3, csx, csy, csz, pos, f, sigma;
    double dir1x, dir1y, dir1z, dir2x, dir2y, dir2z, pt1x, pt1y, pt1z, pt2x, pt2y, pt2z;
    int typ;
} GelElement;
#pragma pack(pop)

#define GEL_INSPNTNUM 0x004D0000 /* too few points */
#define GEL_BADPTNDIS 0x004F0000 /* the points fix no sphere (e.g. all in one plane) */
#define SPHERE 8

int GEL_Sphere(int ptnr, T3DPoint *p, double compwidth, int mode, GelElement *e)
{
    double m[4][5] = {{0}}, c[3] = {0}, r, min = 0, max = 0, sum = 0, sq = 0, scale = 0;
    int i, j, k;
    if (ptnr < 4) return GEL_INSPNTNUM;
    for (i = 0; i < ptnr; i++) { /* the fit runs about the points' mean, for its accuracy */
        c[0] += p[i].x / ptnr;
        c[1] += p[i].y / ptnr;
        c[2] += p[i].z / ptnr;
    }
    /* normal equations of the linear fit: unknowns 2a, 2b, 2c, d */
    for (i = 0; i < ptnr; i++) {
        double x = p[i].x - c[0], y = p[i].y - c[1], z = p[i].z - c[2];
        double row[5] = {x, y, z, 1, x * x + y * y + z * z};
        for (j = 0; j < 4; j++)
            for (k = 0; k < 5; k++) m[j][k] += row[j] * row[k];
    }
    for (j = 0; j < 4; j++) scale = fmax(scale, m[j][j]);
    for (j = 0; j < 4; j++) { /* Gauss-Jordan with partial pivoting */
        int best = j;
        for (i = j + 1; i < 4; i++)
            if (fabs(m[i][j]) > fabs(m[best][j])) best = i;
        if (fabs(m[best][j]) < 1e-10 * scale) return GEL_BADPTNDIS;
        for (k = 0; k < 5; k++) { double t = m[j][k]; m[j][k] = m[best][k]; m[best][k] = t; }
        for (i = 0; i < 4; i++)
            if (i != j) {
                double q = m[i][j] / m[j][j];
                for (k = j; k < 5; k++) m[i][k] -= q * m[j][k];
            }
    }
    e->x = m[0][4] / m[0][0] / 2;
    e->y = m[1][4] / m[1][1] / 2;
    e->z = m[2][4] / m[2][2] / 2;
    r = m[3][4] / m[3][3] + e->x * e->x + e->y * e->y + e->z * e->z;
    if (r <= 0) return GEL_BADPTNDIS;
    e->x += c[0];
    e->y += c[1];
    e->z += c[2];
    e->s1 = sqrt(r);
    for (i = 0; i < ptnr; i++) {
        double dx = p[i].x - e->x, dy = p[i].y - e->y, dz = p[i].z - e->z;
        p[i].dev = sqrt(dx * dx + dy * dy + dz * dz) - e->s1;
        if (i == 0 || p[i].dev < min) min = p[i].dev;
        if (i == 0 || p[i].dev > max) max = p[i].dev;
        sum += p[i].dev;
        sq += p[i].dev * p[i].dev;
    }
    e->f = max - min;
    e->sigma = sqrt(fmax(sq / ptnr - (sum / ptnr) * (sum / ptnr), 0));
    e->typ = SPHERE;
    return 0;
}
