/* Stand-in for the DWPFP matcher library (FPMatcherDWPFP.dll) that MUGPDAFPMatcherDWPFP declares: templates are
   the ridge orientation field of the BMP image (FPTemplate.h); the matcher holds one reference
   template. Strings are ANSI char*, lengths VB Longs (64-bit); messages go to sErrorMsg. */
#include "FPTemplate.h"

#define MAXTEMPLATESIZE 2048

static char g_sReference[MAXTEMPLATESIZE];
static int g_bReference = 0;

static void dw_message(char *sErrorMsg, const int64_t *plMaxMsg, const char *sText)
{
    if (*plMaxMsg <= 0) return;
    strncpy(sErrorMsg, sText, *plMaxMsg - 1);
    sErrorMsg[*plMaxMsg - 1] = '\0';
}

int fnGetMaxTemplateSize(int32_t *piMaxSize)
{
    *piMaxSize = MAXTEMPLATESIZE;
    return 0;
}

/* 0 with the template; 1 no 8, 24 or 32-bit BMP; 2 the template does not fit the buffer. */
int DWPFP_ExtractTemplateFromBMP(const char *sBmp, int64_t *plBmpLength, char *sFPTemplate, int64_t *plTemplateLength, char *sErrorMsg, int64_t *plMaxMsg)
{
    /* MUGPDAFPMatcherDWPFP passes the BMP file's bytes, one byte a character. */
    long n = *plBmpLength > 0 ? (long)*plBmpLength : 0;
    unsigned char *px;
    int w, h, r;

    px = fp_read_bmp((const unsigned char *)sBmp, n, &w, &h);
    if (!px) {
        dw_message(sErrorMsg, plMaxMsg, "Not an uncompressed 8, 24 or 32-bit BMP image.");
        return 1;
    }
    r = fp_make_template(px, w, h, "DW1", sFPTemplate, *plTemplateLength);
    free(px);
    if (r) {
        dw_message(sErrorMsg, plMaxMsg, "Template buffer too small.");
        return 2;
    }
    return 0;
}

/* Makes the template the reference that DWPFP_MatchNextTemplate scores against; 0, or 1. */
int DWPFP_ResetMatcher(const char *sFPTemplate, char *sErrorMsg, int64_t *plMaxMsg)
{
    int c, r;
    const char *t;
    g_bReference = 0;
    if (strlen(sFPTemplate) >= MAXTEMPLATESIZE || fp_parse_template(sFPTemplate, "DW1", &c, &r, &t)) {
        dw_message(sErrorMsg, plMaxMsg, "Invalid template.");
        return 1;
    }
    strcpy(g_sReference, sFPTemplate);
    g_bReference = 1;
    return 0;
}

/* The score against the reference (0 to 100, 100 for the same print), or negative on error. */
int DWPFP_MatchNextTemplate(const char *sFPTemplate, char *sErrorMsg, int64_t *plMaxMsg)
{
    int c1, r1, c2, r2;
    const char *t1, *t2;
    if (!g_bReference) {
        dw_message(sErrorMsg, plMaxMsg, "No reference template.");
        return -1;
    }
    fp_parse_template(g_sReference, "DW1", &c1, &r1, &t1);
    if (fp_parse_template(sFPTemplate, "DW1", &c2, &r2, &t2)) {
        dw_message(sErrorMsg, plMaxMsg, "Invalid template.");
        return -2;
    }
    return fp_score(c1, r1, t1, c2, r2, t2);
}
