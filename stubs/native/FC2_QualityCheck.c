/* Stand-in for the native fingerprint quality library FC2_QualityCheck.dll (a plain stand-in,
   not the vendor's algorithm). From the bitmap's pixels, in 16x16 blocks: foreground = blocks
   with ridge contrast; quality score 0..100 = mean ridge-orientation coherence of the foreground
   times its coverage; minutiae = ridge endings and bifurcations of the thinned ridges; cores and
   deltas = Poincare index of the block orientation field. Returns 0, or -1 with a message in
   the error buffer when the file is no readable BMP. Marshalling as the VB Declare on desktop
   .NET: ANSI string, ByRef Long = int64_t*, byte array, ByVal Long = int64_t, Integer return. */
#include <math.h>
#include "GreyBitmap.h"

#define B 16

static double wrapHalfPi(double d)
{
    while (d > M_PI / 2) d -= M_PI;
    while (d <= -M_PI / 2) d += M_PI;
    return d;
}

/* Zhang-Suen thinning of a 0/1 image (border pixels are 0). */
static void thin(unsigned char *im, int w, int h)
{
    unsigned char *del = calloc((size_t)w * h, 1);
    int changed = 1, pass, x, y, k;
    while (changed) {
        changed = 0;
        for (pass = 0; pass < 2; pass++) {
            memset(del, 0, (size_t)w * h);
            for (y = 1; y < h - 1; y++)
                for (x = 1; x < w - 1; x++) {
                    unsigned char *p = im + (size_t)y * w + x;
                    int n[8], b = 0, a = 0;
                    if (!*p) continue;
                    n[0] = p[-w]; n[1] = p[-w + 1]; n[2] = p[1]; n[3] = p[w + 1];
                    n[4] = p[w]; n[5] = p[w - 1]; n[6] = p[-1]; n[7] = p[-w - 1];
                    for (k = 0; k < 8; k++) { b += n[k]; a += !n[k] && n[(k + 1) % 8]; }
                    if (b < 2 || b > 6 || a != 1) continue;
                    if (pass == 0 ? (n[0] && n[2] && n[4]) || (n[2] && n[4] && n[6])
                                  : (n[0] && n[2] && n[6]) || (n[0] && n[4] && n[6])) continue;
                    del[(size_t)y * w + x] = 1;
                }
            for (k = 0; k < w * h; k++) if (del[k]) { im[k] = 0; changed = 1; }
        }
    }
    free(del);
}

int FC2_QualityCheck(const char *sFileName, int64_t *plQualityScore, int64_t *plMinutiaCount,
                     int64_t *plCoreCount, int64_t *plDeltaCount, unsigned char *abyErrMsg, int64_t lErrMsgLen)
{
    int w, h, bw, bh, bx, by, x, y, i, j, k, nFg = 0, nMin = 0, nCore = 0, nDelta = 0;
    unsigned char *g = gb_read(sFileName, &w, &h), *fg, *ridge, *mark;
    double *mean, *theta, *c2, *s2, cohSum = 0;

    if (!g) {
        if (abyErrMsg && lErrMsgLen > 0)
            snprintf((char *)abyErrMsg, (size_t)lErrMsgLen, "Cannot read bitmap file %s", sFileName ? sFileName : "");
        return -1;
    }
    bw = w / B; bh = h / B;
    fg = calloc((size_t)(bw + 1) * (bh + 1), 1);
    mean = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double));
    theta = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double));
    c2 = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double));
    s2 = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double));

    /* Block statistics: contrast, gradient tensor, coherence and ridge orientation. */
    for (by = 0; by < bh; by++)
        for (bx = 0; bx < bw; bx++) {
            double sum = 0, sq = 0, gxx = 0, gyy = 0, gxy = 0, coh;
            for (y = by * B; y < by * B + B; y++)
                for (x = bx * B; x < bx * B + B; x++) {
                    const unsigned char *p = g + (size_t)y * w + x;
                    sum += *p; sq += (double)*p * *p;
                    if (x > 0 && y > 0 && x < w - 1 && y < h - 1) {
                        double gx = (p[-w + 1] + 2 * p[1] + p[w + 1]) - (p[-w - 1] + 2 * p[-1] + p[w - 1]);
                        double gy = (p[w - 1] + 2 * p[w] + p[w + 1]) - (p[-w - 1] + 2 * p[-w] + p[-w + 1]);
                        gxx += gx * gx; gyy += gy * gy; gxy += gx * gy;
                    }
                }
            k = by * bw + bx;
            mean[k] = sum / (B * B);
            if (sqrt(sq / (B * B) - mean[k] * mean[k]) < 12 || gxx + gyy <= 0) continue;
            coh = sqrt((gxx - gyy) * (gxx - gyy) + 4 * gxy * gxy) / (gxx + gyy);
            fg[k] = 1;
            nFg++;
            cohSum += coh;
            c2[k] = gxx - gyy; s2[k] = 2 * gxy;
        }
    /* Smoothed orientation (doubled angles averaged over 3x3 blocks). */
    for (by = 0; by < bh; by++)
        for (bx = 0; bx < bw; bx++) {
            double c = 0, s = 0;
            for (j = -1; j <= 1; j++)
                for (i = -1; i <= 1; i++)
                    if (by + j >= 0 && by + j < bh && bx + i >= 0 && bx + i < bw) {
                        c += c2[(by + j) * bw + bx + i]; s += s2[(by + j) * bw + bx + i];
                    }
            theta[by * bw + bx] = 0.5 * atan2(s, c) + M_PI / 2;
        }

    /* Ridges: darker than the block mean, in foreground blocks; then thinned. */
    ridge = calloc((size_t)w * h, 1);
    for (y = 1; y < bh * B - 1; y++)
        for (x = 1; x < bw * B - 1; x++)
            if (fg[(y / B) * bw + x / B] && g[(size_t)y * w + x] < mean[(y / B) * bw + x / B])
                ridge[(size_t)y * w + x] = 1;
    thin(ridge, w, h);

    /* Minutiae: crossing number 1 (ending) or 3 (bifurcation), inside the foreground (all
       neighbour blocks foreground), at least 8 pixels from one already counted. */
    mark = calloc((size_t)w * h, 1);
    for (y = B; y < bh * B - B; y++)
        for (x = B; x < bw * B - B; x++) {
            unsigned char *p = ridge + (size_t)y * w + x;
            int n[8], cn = 0, inside = 1, near = 0;
            if (!*p) continue;
            for (j = -1; j <= 1; j++)
                for (i = -1; i <= 1; i++)
                    if (!fg[(y / B + j) * bw + x / B + i]) inside = 0;
            if (!inside) continue;
            n[0] = p[-w]; n[1] = p[-w + 1]; n[2] = p[1]; n[3] = p[w + 1];
            n[4] = p[w]; n[5] = p[w - 1]; n[6] = p[-1]; n[7] = p[-w - 1];
            for (k = 0; k < 8; k++) cn += n[k] != n[(k + 1) % 8];
            cn /= 2;
            if (cn != 1 && cn != 3) continue;
            for (j = -8; j <= 8 && !near; j++)
                for (i = -8; i <= 8; i++)
                    if (mark[(size_t)(y + j) * w + x + i]) { near = 1; break; }
            if (near) continue;
            mark[(size_t)y * w + x] = 1;
            nMin++;
        }

    /* Singular points: Poincare index around the 8 neighbours of a foreground block. */
    memset(mark, 0, (size_t)w * h);
    for (by = 1; by < bh - 1; by++)
        for (bx = 1; bx < bw - 1; bx++) {
            static const int ox[9] = {-1, 0, 1, 1, 1, 0, -1, -1, -1}, oy[9] = {-1, -1, -1, 0, 1, 1, 1, 0, -1};
            double sum = 0;
            int all = 1, near = 0;
            for (k = 0; k < 8; k++) {
                if (!fg[(by + oy[k]) * bw + bx + ox[k]]) all = 0;
                sum += wrapHalfPi(theta[(by + oy[k + 1]) * bw + bx + ox[k + 1]] - theta[(by + oy[k]) * bw + bx + ox[k]]);
            }
            if (!all || fabs(fabs(sum) - M_PI) > M_PI / 4) continue;
            for (j = -2; j <= 2; j++)
                for (i = -2; i <= 2; i++)
                    if (by + j >= 0 && by + j < bh && bx + i >= 0 && bx + i < bw && mark[(by + j) * bw + bx + i]) near = 1;
            if (near) continue;
            mark[by * bw + bx] = 1;
            if (sum > 0) nCore++; else nDelta++;
        }

    *plQualityScore = nFg ? (int64_t)lround(100.0 * cohSum / nFg * fmin(1.0, 3.0 * nFg / ((double)bw * bh))) : 0;
    *plMinutiaCount = nMin;
    *plCoreCount = nCore;
    *plDeltaCount = nDelta;
    if (abyErrMsg && lErrMsgLen > 0) abyErrMsg[0] = 0;
    free(g); free(fg); free(mean); free(theta); free(c2); free(s2); free(ridge); free(mark);
    return 0;
}
