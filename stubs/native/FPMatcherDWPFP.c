/* Stand-in for the DWPFP matcher library (FPMatcherDWPFP.dll) that 003 declares: templates are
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

/* 003 passes the BMP file as text read with a UTF-8 reader, in the ANSI encoding (UTF-8 on
   Mono): each character is a byte below 0x80, a UTF-8 sequence standing for its own bytes, or
   U+FFFD for lost bytes of 0x80 or more (taken as light grey 0xC0); any other byte is itself. */
static long dw_text_to_bytes(const unsigned char *s, int64_t nChars, unsigned char *out)
{
    long i = 0, n = 0;
    int64_t c;
    for (c = 0; c < nChars; c++) {
        unsigned char b = s[i];
        int len = b >= 0xF0 && b <= 0xF4 ? 4 : b >= 0xE0 && b < 0xF0 ? 3 : b >= 0xC2 && b < 0xE0 ? 2 : 1, k;
        for (k = 1; k < len; k++)
            if ((s[i + k] & 0xC0) != 0x80) { len = 1; break; }
        if (len == 3 && b == 0xEF && s[i + 1] == 0xBF && s[i + 2] == 0xBD) {
            out[n++] = 0xC0;
            i += 3;
            continue;
        }
        if (len == 4) c++; /* two UTF-16 characters */
        memcpy(out + n, s + i, len);
        n += len;
        i += len;
    }
    return n;
}

int fnGetMaxTemplateSize(int32_t *piMaxSize)
{
    *piMaxSize = MAXTEMPLATESIZE;
    return 0;
}

/* 0 with the template; 1 no 8, 24 or 32-bit BMP; 2 the template does not fit the buffer. */
int DWPFP_ExtractTemplateFromBMP(const char *sBmp, int64_t *plBmpLength, char *sFPTemplate, int64_t *plTemplateLength, char *sErrorMsg, int64_t *plMaxMsg)
{
    int64_t nChars = *plBmpLength > 0 ? *plBmpLength : 0;
    unsigned char *data = malloc(nChars * 4 + 1), *px;
    long n = dw_text_to_bytes((const unsigned char *)sBmp, nChars, data);
    int w, h, r;

    px = fp_read_bmp(data, n, &w, &h);
    free(data);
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
