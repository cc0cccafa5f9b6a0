/* Stand-in for the native image library "imagingrium" of this program: shared declarations of
 * imagingrium.c and imrcolor.c. Struct layouts follow the VB Structures in src/imrDLLcallModule.vb. */
#include <stdint.h>
#include <stddef.h>
#include <stdio.h>

#define EXPORT __attribute__((visibility("default")))

enum { IMR_EARG = -1, IMR_EOPEN = -2, IMR_EFORMAT = -5, IMR_EWRITE = -6, IMR_ESIZE = -7, IMR_EMEM = -65, IMR_ELICENSE = -100 };

typedef struct { uint8_t b, g, r, a; } BGRACOL;
typedef struct { double kg0, c1, kg1, c2, kg2, cp2; int32_t nrep, reserve; } GCTRL;
typedef struct { double c1in, c1out, c2in, c2out, c3in, c3out, c4in, c4out; int32_t onoff, curveon; } DYNRNG;
typedef struct { double rk, gk, bk; } RGBCOEF;
typedef struct { int32_t norm1, norm2, norm3, norm4; } COLSAT;
typedef struct { double x0, x1, x2, x3, x4, slope0; } XREPLACE;
typedef struct { XREPLACE h, s, v; } HSVREPLACE;
typedef struct {
    HSVREPLACE skycolor, skincolor;
    DYNRNG dr;
    GCTRL gc, gccmax, gcrgbctrl, gcshd;
    RGBCOEF coef;
    COLSAT cs;
    int32_t skycolorON, skincolorON, suppress, y1suppress, y2suppress, n1suppress, n2suppress,
            ShadowType, sharpen, edgethresh, divforlap7x7, isolatethresh, noisedellevel;
} CGAINPAR;
typedef struct { int32_t wfilter, hfilter, G[64], filterdiv, filteroffset, filtercolsel, filremisopthre,
                 lutin[6], lutout[6], filaddsubt; } FILTERPAR;
typedef struct { int32_t rav, gav, bav, rtar, gtar, btar, atar, correl1, correl2, v1, v2, v3, v4,
                 rgbp1m1, delisopixs, c2cType, xclick, yclick; } C2CPAR;
typedef struct { int32_t b, g, r, a; } COLSEA;
typedef struct { int32_t rav, gav, bav, cmaxav, sigmaCmax, costav1024, sigmacost1024; } STATCOLSTR;
_Static_assert(sizeof(CGAINPAR) == 680 && offsetof(CGAINPAR, noisedellevel) == 672, "CGAINPAR");
_Static_assert(sizeof(FILTERPAR) == 332 && offsetof(FILTERPAR, filaddsubt) == 328, "FILTERPAR");
_Static_assert(sizeof(C2CPAR) == 72 && sizeof(COLSEA) == 16 && sizeof(STATCOLSTR) == 28, "small");

extern double imr_yk[3];               /* luma coefficients (imr_setrgbcoef_yfilter) */
int imr_fail(int code);                /* stores the message of a code, returns the code */
FILE *imr_fopen(const char *fn, const char *mode);
int imr_bmp_planes(const char *fn, int *w, int *h, uint8_t **r, uint8_t **g, uint8_t **b);
int imr_bmp24_save(const char *fn, int w, int h, const uint8_t *r, const uint8_t *g, const uint8_t *b);
static inline uint8_t imr_clamp(double v) { return v <= 0 ? 0 : v >= 255 ? 255 : (uint8_t)(v + 0.5); }
static inline double imr_luma(double r, double g, double b) { return imr_yk[0] * r + imr_yk[1] * g + imr_yk[2] * b; }
