/* Shared by the FPMatcherCrossmatch and FPMatcherDWPFP stand-ins: a fingerprint template is the
   ridge orientation field of a BMP image, one letter per block ('A'..'P' for 16 directions,
   '-' where the block holds no clear ridges), behind a "TAG:colsxrows:" header. */
#ifndef FPTEMPLATE_H
#define FPTEMPLATE_H
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static uint32_t fp_u32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }

/* Grey pixels (malloc'd, top row first) of an uncompressed 8, 24 or 32-bit BMP held in memory;
   rows the data does not reach stay white. NULL when it is no such BMP. */
static unsigned char *fp_read_bmp(const unsigned char *d, long n, int *pw, int *ph)
{
    int w, h, bpp, stride, x, y, i, nPal, bottomUp;
    uint32_t off;
    unsigned char grey[256], *px;

    if (n < 54 || d[0] != 'B' || d[1] != 'M') return NULL;
    off = fp_u32(d + 10);
    w = (int32_t)fp_u32(d + 18);
    h = (int32_t)fp_u32(d + 22);
    bpp = d[28] | d[29] << 8;
    bottomUp = h > 0;
    if (h < 0) h = -h;
    if (w <= 0 || h <= 0 || w > 4096 || h > 4096 || fp_u32(d + 30) != 0 || (bpp != 8 && bpp != 24 && bpp != 32))
        return NULL;
    for (i = 0; i < 256; i++) grey[i] = (unsigned char)i;
    if (bpp == 8) {
        nPal = fp_u32(d + 46) ? (int)fp_u32(d + 46) : 256;
        for (i = 0; i < nPal && i < 256; i++) {
            long e = 14 + (long)fp_u32(d + 14) + 4L * i;
            if (e + 3 <= n) grey[i] = (unsigned char)((d[e] + d[e + 1] + d[e + 2]) / 3);
        }
    }
    stride = ((w * bpp + 31) / 32) * 4;
    px = malloc((size_t)w * h);
    memset(px, 255, (size_t)w * h);
    for (y = 0; y < h; y++) {
        long r = (long)off + (long)(bottomUp ? h - 1 - y : y) * stride;
        for (x = 0; x < w; x++) {
            long p = r + (long)x * (bpp / 8);
            if (p + bpp / 8 > n) break;
            px[y * w + x] = bpp == 8 ? grey[d[p]] : (unsigned char)((d[p] + d[p + 1] + d[p + 2]) / 3);
        }
    }
    *pw = w;
    *ph = h;
    return px;
}

/* Writes the template of the image into out (at most max - 1 characters); 0, or 1 if it does not fit. */
static int fp_make_template(const unsigned char *px, int w, int h, const char *tag, char *out, long max)
{
    int b = 8, cols, rows, c, r, x, y, len;
    char head[40];

    while ((w > h ? w : h) > b * 40) b++;
    cols = w / b;
    rows = h / b;
    len = snprintf(head, sizeof head, "%s:%dx%d:", tag, cols, rows);
    if (len + (long)cols * rows + 1 > max) return 1;
    strcpy(out, head);
    for (r = 0; r < rows; r++)
        for (c = 0; c < cols; c++) {
            double gxx = 0, gyy = 0, gxy = 0, theta;
            /* gradients over the block and half a block around it */
            int x0 = c * b - b / 2, y0 = r * b - b / 2, n = 0;
            for (y = y0; y < y0 + 2 * b; y++)
                for (x = x0; x < x0 + 2 * b; x++) {
                    double gx, gy;
                    if (x < 1 || y < 1 || x >= w - 1 || y >= h - 1) continue;
                    gx = px[y * w + x + 1] - px[y * w + x - 1];
                    gy = px[(y + 1) * w + x] - px[(y - 1) * w + x];
                    gxx += gx * gx;
                    gyy += gy * gy;
                    gxy += gx * gy;
                    n++;
                }
            /* weak or incoherent gradients: background or smudge */
            if (n == 0 || (gxx + gyy) / n < 100 || sqrt((gxx - gyy) * (gxx - gyy) + 4 * gxy * gxy) < 0.3 * (gxx + gyy)) {
                out[len++] = '-';
                continue;
            }
            theta = 0.5 * atan2(2 * gxy, gxx - gyy) + M_PI / 2; /* ridges run across the gradient */
            out[len++] = (char)('A' + (int)floor(theta / M_PI * 16 + 0.5) % 16);
        }
    out[len] = '\0';
    return 0;
}

/* Header of a template; 0 when it is well formed, with its block letters in *codes. */
static int fp_parse_template(const char *t, const char *tag, int *cols, int *rows, const char **codes)
{
    size_t n = strlen(tag);
    int used = 0;
    const char *p;
    if (strncmp(t, tag, n) != 0 || sscanf(t + n, ":%dx%d:%n", cols, rows, &used) != 2 || used == 0) return 1;
    *codes = t + n + used;
    for (p = *codes; *p; p++)
        if (*p != '-' && (*p < 'A' || *p > 'P')) return 1;
    return *cols < 0 || *rows < 0 || (long)strlen(*codes) != (long)*cols * *rows;
}

/* 0 to 100: the share of ridge blocks (in either template) whose directions agree within one step. */
static int fp_score(int c1, int r1, const char *t1, int c2, int r2, const char *t2)
{
    int r, c, agree = 0, any = 0;
    int cols = c1 > c2 ? c1 : c2, rows = r1 > r2 ? r1 : r2;
    for (r = 0; r < rows; r++)
        for (c = 0; c < cols; c++) {
            char a = r < r1 && c < c1 ? t1[r * c1 + c] : '-';
            char b = r < r2 && c < c2 ? t2[r * c2 + c] : '-';
            int d;
            if (a == '-' && b == '-') continue;
            any++;
            if (a == '-' || b == '-') continue;
            d = abs(a - b);
            if (d <= 1 || d >= 15) agree++;
        }
    return any ? agree * 100 / any : 0;
}
#endif
