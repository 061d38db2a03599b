/* Stand-in for the Crossmatch matcher library (FPMatcherCrossmatch.dll) that MUGPDAFPMatcherCrossmatch declares:
   templates are the ridge orientation field of the BMP image (FPTemplate.h). Strings are ANSI
   char*; the template buffers hold 2048 bytes. */
#include "FPTemplate.h"

#define TEMPLATESIZE 2048

/* 0; 1 the file cannot be read; 2 no 8, 24 or 32-bit BMP; 3 the template does not fit. */
int fnEnrollPrint(const char *sBmpFileName, char *sFPTemplate)
{
    FILE *f = fopen(sBmpFileName, "rb");
    unsigned char *data, *px;
    long n;
    int w, h, r;

    if (!f) return 1;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    data = malloc(n > 0 ? n : 1);
    if (n <= 0 || fread(data, 1, n, f) != (size_t)n) { fclose(f); free(data); return 1; }
    fclose(f);
    px = fp_read_bmp(data, n, &w, &h);
    free(data);
    if (!px) return 2;
    r = fp_make_template(px, w, h, "XM1", sFPTemplate, TEMPLATESIZE) ? 3 : 0;
    free(px);
    return r;
}

/* 0 with the score (0 to 100, 100 for the same print); 2 when a template is malformed. */
int fnMatchTemplates(const char *sFPTemplate1, const char *sFPTemplate2, int32_t *piScore)
{
    int c1, r1, c2, r2;
    const char *t1, *t2;
    if (fp_parse_template(sFPTemplate1, "XM1", &c1, &r1, &t1) || fp_parse_template(sFPTemplate2, "XM1", &c2, &r2, &t2))
        return 2;
    *piScore = fp_score(c1, r1, t1, c2, r2, t2);
    return 0;
}
