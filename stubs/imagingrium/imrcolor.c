/* Stand-in for the native image library "imagingrium" of this program (the original engine is not
 * available). This file: colour processing (gain, HSV replacement, colour temperature, white
 * balance, colour statistics), colour-to-colour replacement, gradation and the filters.
 * Where the program's code leaves an algorithm open, a plain well-known one is used (see comments). */
#include <stdlib.h>
#include <string.h>
#include <math.h>
#include "imr.h"

#define MAX3(a, b, c) ((a) > (b) ? ((a) > (c) ? (a) : (c)) : ((b) > (c) ? (b) : (c)))
#define MIN3(a, b, c) ((a) < (b) ? ((a) < (c) ? (a) : (c)) : ((b) < (c) ? (b) : (c)))

EXPORT int32_t imr_setrgbcoef_yfilter(const RGBCOEF *c)
{
    if (!c || c->rk < 0 || c->gk < 0 || c->bk < 0 || c->rk + c->gk + c->bk <= 0) return IMR_EARG;
    imr_yk[0] = c->rk; imr_yk[1] = c->gk; imr_yk[2] = c->bk;
    return 0;
}

/* Rec.709 transfer: 8-bit code <-> linear light 0..1 (the program's own white-balance table). */
static double lin709(double v) { v /= 255; return v > 0.0812 ? pow((v + 0.099) / 1.099, 1 / 0.45) : v / 4.5; }
static double enc709(double l) { return 255 * (l < 0.018 ? 4.5 * l : 1.099 * pow(l, 0.45) - 0.099); }

/* Colour temperature -> linear sRGB with G = 1024. Chromaticity: CIE daylight locus for
 * T >= 4000 K (so 6504 K gives D65, neutral), Planckian locus by the cubic fit of Kim et al.
 * below (extrapolated under 1667 K); then XYZ -> linear sRGB. */
EXPORT int32_t imr_colortemp2rgb(int32_t K, int32_t *r, int32_t *g, int32_t *b)
{
    double T = K < 1000 ? 1000 : K > 25000 ? 25000 : K, x, y, X, Z, R, G, B;
    if (T >= 4000) {
        x = T <= 7000 ? -4.6070e9 / (T * T * T) + 2.9678e6 / (T * T) + 0.09911e3 / T + 0.244063
                      : -2.0064e9 / (T * T * T) + 1.9018e6 / (T * T) + 0.24748e3 / T + 0.237040;
        y = -3 * x * x + 2.870 * x - 0.275;
    } else {
        x = -0.2661239e9 / (T * T * T) - 0.2343589e6 / (T * T) + 0.8776956e3 / T + 0.179910;
        y = T < 2222 ? -1.1063814 * x * x * x - 1.34811020 * x * x + 2.18555832 * x - 0.20219683
                     : -0.9549476 * x * x * x - 1.37418593 * x * x + 2.09137015 * x - 0.16748867;
    }
    X = x / y; Z = (1 - x - y) / y;
    R = 3.2406 * X - 1.5372 - 0.4986 * Z;
    G = -0.9689 * X + 1.8758 + 0.0415 * Z;
    B = 0.0557 * X - 0.2040 + 1.0570 * Z;
    *g = 1024;
    *r = (int32_t)lround(R / G * 1024); *b = (int32_t)lround(B / G * 1024);
    if (*r < 1) *r = 1;
    if (*b < 1) *b = 1;
    return 0;
}

/* Per-channel means in linear light (Rec.709 decoded), as 0..255. */
EXPORT int32_t imr_imgrgbav(const uint8_t *r, const uint8_t *g, const uint8_t *b, int32_t wh, int32_t *rav, int32_t *gav, int32_t *bav)
{
    double t[256], s[3] = {0, 0, 0};
    if (wh <= 0) return IMR_EARG;
    for (int i = 0; i < 256; i++) t[i] = lin709(i) * 255;
    for (long i = 0; i < wh; i++) s[0] += t[r[i]], s[1] += t[g[i]], s[2] += t[b[i]];
    *rav = lround(s[0] / wh); *gav = lround(s[1] / wh); *bav = lround(s[2] / wh);
    return 0;
}

/* G kept; R and B scaled in linear light: type 1 divides by corr/1024 (correction), type 2
 * multiplies (effect). In place allowed (a lookup per pixel). */
EXPORT int32_t imr_whitebalance(int32_t type, const uint8_t *ri, const uint8_t *gi, const uint8_t *bi,
                                uint8_t *ro, uint8_t *go, uint8_t *bo, int32_t wh, int32_t rc1024, int32_t bc1024)
{
    uint8_t lr[256], lb[256];
    double kr, kb;
    if ((type != 1 && type != 2) || wh <= 0 || rc1024 < 1 || bc1024 < 1) return imr_fail(IMR_EARG);
    kr = type == 1 ? 1024.0 / rc1024 : rc1024 / 1024.0;
    kb = type == 1 ? 1024.0 / bc1024 : bc1024 / 1024.0;
    for (int i = 0; i < 256; i++) lr[i] = imr_clamp(enc709(fmin(1, lin709(i) * kr))), lb[i] = imr_clamp(enc709(fmin(1, lin709(i) * kb)));
    for (long i = 0; i < wh; i++) ro[i] = lr[ri[i]], go[i] = gi[i], bo[i] = lb[bi[i]];
    return 0;
}

/* 1024 * cos of the angle between two colours (1024 if both are black, 0 if one is). */
static int cos1024(double r, double g, double b, double R, double G, double B)
{
    double n = sqrt(r * r + g * g + b * b) * sqrt(R * R + G * G + B * B);
    if (n == 0) return (r + g + b == 0 && R + G + B == 0) ? 1024 : 0;
    return (int)lround(1024 * (r * R + g * G + b * B) / n);
}

EXPORT int32_t imr_statcol(int32_t n, const uint8_t *r, const uint8_t *g, const uint8_t *b, STATCOLSTR *st)
{
    double sr = 0, sg = 0, sb = 0, sm = 0, sm2 = 0, sc = 0, sc2 = 0;
    if (n <= 0 || !st) return IMR_EARG;
    for (long i = 0; i < n; i++) {
        double m = MAX3(r[i], g[i], b[i]);
        sr += r[i]; sg += g[i]; sb += b[i]; sm += m; sm2 += m * m;
    }
    sr /= n; sg /= n; sb /= n; sm /= n;
    for (long i = 0; i < n; i++) {
        double c = cos1024(r[i], g[i], b[i], sr, sg, sb);
        sc += c; sc2 += c * c;
    }
    sc /= n;
    st->rav = lround(sr); st->gav = lround(sg); st->bav = lround(sb); st->cmaxav = lround(sm);
    st->sigmaCmax = lround(sqrt(fmax(0, sm2 / n - sm * sm)));
    st->costav1024 = lround(sc); st->sigmacost1024 = lround(sqrt(fmax(0, sc2 / n - sc * sc)));
    return 0;
}

/* ---------------- HSV replacement ---------------- */
static double trap(double x, double x1, double x2, double x3, double x4)
{
    if (x < x1 || x > x4) return 0;
    if (x < x2) return x2 > x1 ? (x - x1) / (x2 - x1) : 1;
    if (x <= x3) return 1;
    return x4 > x3 ? (x4 - x) / (x4 - x3) : 1;
}

/* Pixels inside the trapezoid windows h1..h4 (degrees), s1..s4 (0..1), v1..v4 (0..255) move
 * towards (h0, s0, v0) by membership x slope. Plain HSV (hexcone) model. */
static void hsvrep(double *rgb, const HSVREPLACE *p)
{
    double r = rgb[0], g = rgb[1], b = rgb[2], mx = MAX3(r, g, b), mn = MIN3(r, g, b), d = mx - mn, h = 0, s, v = mx, m, f;
    if (d > 0) h = mx == r ? 60 * fmod((g - b) / d + 6, 6) : mx == g ? 60 * ((b - r) / d + 2) : 60 * ((r - g) / d + 4);
    s = mx > 0 ? d / mx : 0;
    m = fmax(trap(h, p->h.x1, p->h.x2, p->h.x3, p->h.x4), fmax(trap(h + 360, p->h.x1, p->h.x2, p->h.x3, p->h.x4), trap(h - 360, p->h.x1, p->h.x2, p->h.x3, p->h.x4)));
    m *= trap(s, p->s.x1, p->s.x2, p->s.x3, p->s.x4) * trap(v, p->v.x1, p->v.x2, p->v.x3, p->v.x4);
    if (m <= 0) return;
    double dh = fmod(p->h.x0 - h + 540, 360) - 180;
    h = fmod(h + dh * m * p->h.slope0 + 360, 360);
    s = fmin(1, fmax(0, s + (p->s.x0 - s) * m * p->s.slope0));
    v = fmin(255, fmax(0, v + (p->v.x0 - v) * m * p->v.slope0));
    f = h / 60;
    int k = (int)f % 6;
    double c = v * s, x = c * (1 - fabs(fmod(f, 2) - 1)), o = v - c, t[6][3] = {{c, x, 0}, {x, c, 0}, {0, c, x}, {0, x, c}, {x, 0, c}, {c, 0, x}};
    for (int i = 0; i < 3; i++) rgb[i] = t[k][i] + o;
}

EXPORT int32_t imr_creplace(const uint8_t *ri, const uint8_t *gi, const uint8_t *bi, uint8_t *ro, uint8_t *go, uint8_t *bo,
                            int32_t w, int32_t h, const HSVREPLACE *hsv)
{
    if (w <= 0 || h <= 0 || !hsv) return imr_fail(IMR_EARG);
    for (long i = 0; i < (long)w * h; i++) {
        double c[3] = {ri[i], gi[i], bi[i]};
        hsvrep(c, hsv);
        ro[i] = imr_clamp(c[0]); go[i] = imr_clamp(c[1]); bo[i] = imr_clamp(c[2]);
    }
    return 0;
}

/* ---------------- colour gain (method 921) ---------------- */
/* Gain curve of a GCTRL (free choice; cp2 unused): the gain is piecewise linear through (0, kg0),
 * (c1, kg1), (c2, kg2), (1, 1); f(x) = x * gain(x), clipped to 0..1. */
static double gcurve(const GCTRL *g, double x)
{
    double k;
    if (!(g->c1 > 0 && g->c2 > g->c1 && g->c2 < 1)) return x;
    k = x < g->c1 ? g->kg0 + (g->kg1 - g->kg0) * x / g->c1
      : x < g->c2 ? g->kg1 + (g->kg2 - g->kg1) * (x - g->c1) / (g->c2 - g->c1)
      : g->kg2 + (1 - g->kg2) * (x - g->c2) / (1 - g->c2);
    return fmin(1, fmax(0, x * k));
}

static void scale3(double *c, double k) { for (int i = 0; i < 3; i++) c[i] = fmin(1, c[i] * k); }

/* Tone curve through (c1in, c1out) .. (c4in, c4out), piecewise linear, flat outside. */
static double tone(const DYNRNG *d, double x)
{
    const double pi[4] = {d->c1in, d->c2in, d->c3in, d->c4in}, po[4] = {d->c1out, d->c2out, d->c3out, d->c4out};
    if (x <= pi[0]) return po[0];
    for (int k = 1; k < 4; k++)
        if (x <= pi[k]) return pi[k] > pi[k - 1] ? po[k - 1] + (po[k] - po[k - 1]) * (x - pi[k - 1]) / (pi[k] - pi[k - 1]) : po[k];
    return po[3];
}

static double ramp(double x, double a, double b) { return x <= a ? 0 : x >= b ? 1 : (x - a) / (b - a); }

/* Point stages of method 921 on one pixel (0..1): tone curve (dr); luma gain (gc); per-channel
 * curve (gcrgbctrl) rescaled to keep the luma, so it only rebalances the channels; saturation gain (gccmax) held back on near-grey or dark pixels by
 * suppress/1024 (chroma ramp n1..n2, luma ramp y1..y2, in 0..255 units); shadow curve (gcshd) by
 * ShadowType: 1/3 per channel, 2/5 on luma, 4 on Cmax. COLSAT is not used. */
static void cgain_px(double *c, const CGAINPAR *p)
{
    double y, m, mn, k;
    if (p->dr.onoff) for (int i = 0; i < 3; i++) c[i] = fmin(1, fmax(0, tone(&p->dr, c[i])));
    for (int n = 0; n < p->gc.nrep; n++)
        if ((y = imr_luma(c[0], c[1], c[2])) > 0) scale3(c, gcurve(&p->gc, y) / y);
    for (int n = 0; n < p->gcrgbctrl.nrep; n++) {
        y = imr_luma(c[0], c[1], c[2]);
        for (int i = 0; i < 3; i++) c[i] = gcurve(&p->gcrgbctrl, c[i]);
        if ((m = imr_luma(c[0], c[1], c[2])) > 0) scale3(c, y / m);
    }
    for (int n = 0; n < p->gccmax.nrep; n++) {
        m = MAX3(c[0], c[1], c[2]); mn = MIN3(c[0], c[1], c[2]); y = imr_luma(c[0], c[1], c[2]);
        if (m <= 0 || m == mn) break;
        k = gcurve(&p->gccmax, (m - mn) / m) / ((m - mn) / m);
        double sup = p->suppress / 1024.0 * (1 - fmin(ramp((m - mn) * 255, p->n1suppress, p->n2suppress), ramp(y * 255, p->y1suppress, p->y2suppress)));
        k = 1 + (k - 1) * (1 - fmin(1, fmax(0, sup)));
        for (int i = 0; i < 3; i++) c[i] = fmin(1, fmax(0, y + (c[i] - y) * k));
    }
    for (int n = 0; n < p->gcshd.nrep; n++)
        switch (p->ShadowType) {
        case 1: case 3: for (int i = 0; i < 3; i++) c[i] = gcurve(&p->gcshd, c[i]); break;
        case 2: case 5: if ((y = imr_luma(c[0], c[1], c[2])) > 0) scale3(c, gcurve(&p->gcshd, y) / y); break;
        case 4: if ((m = MAX3(c[0], c[1], c[2])) > 0) scale3(c, gcurve(&p->gcshd, m) / m); break;
        }
}

static void sortv(int *v, int n)
{
    for (int i = 1; i < n; i++) for (int j = i; j > 0 && v[j - 1] > v[j]; j--) { int t = v[j]; v[j] = v[j - 1]; v[j - 1] = t; }
}
static int med9(int *v) { return sortv(v, 9), v[4]; }

static long clampi(long v, long n) { return v < 0 ? 0 : v >= n ? n - 1 : v; }

/* Neighbourhood stages: sharpening adds the 3x3 Laplacian of luma times sharpen/8 (cored: |lap| <=
 * edgethresh is ignored), plus a 7x7 Laplacian * 256 / divforlap7x7 when that is > 0; noise
 * removal blends each channel towards its 3x3 median by noisedellevel/12. Borders replicate. */
static int cgain_nbr(uint8_t *o[3], int w, int h, const CGAINPAR *p)
{
    long n = (long)w * h;
    uint8_t *t = malloc(3 * n);
    if (!t) return IMR_EMEM;
    if (p->sharpen > 0) {
        float *y = malloc(n * sizeof(float));
        if (!y) { free(t); return IMR_EMEM; }
        for (long i = 0; i < n; i++) y[i] = imr_luma(o[0][i], o[1][i], o[2][i]);
        for (long j = 0; j < h; j++)
            for (long i = 0; i < w; i++) {
                double c = y[j * w + i], l = 4 * c - y[clampi(j - 1, h) * w + i] - y[clampi(j + 1, h) * w + i]
                                               - y[j * w + clampi(i - 1, w)] - y[j * w + clampi(i + 1, w)], d = 0;
                if (fabs(l) > p->edgethresh) d = l * p->sharpen / 8;
                if (p->divforlap7x7 > 0) {
                    double s = 0;
                    for (int q = -3; q <= 3; q++) for (int r = -3; r <= 3; r++) s += y[clampi(j + q, h) * w + clampi(i + r, w)];
                    d += (49 * c - s) * 256 / p->divforlap7x7;
                }
                for (int k = 0; k < 3; k++) t[k * n + j * w + i] = imr_clamp(o[k][j * w + i] + d);
            }
        for (int k = 0; k < 3; k++) memcpy(o[k], t + k * n, n);
        free(y);
    }
    if (p->noisedellevel > 0) {
        double f = fmin(1, p->noisedellevel / 12.0);
        for (int k = 0; k < 3; k++) memcpy(t + k * n, o[k], n);
        for (int k = 0; k < 3; k++)
            for (long j = 0; j < h; j++)
                for (long i = 0; i < w; i++) {
                    int v[9], q = 0;
                    for (int dy = -1; dy <= 1; dy++) for (int dx = -1; dx <= 1; dx++) v[q++] = t[k * n + clampi(j + dy, h) * w + clampi(i + dx, w)];
                    o[k][j * w + i] = imr_clamp(t[k * n + j * w + i] + (med9(v) - t[k * n + j * w + i]) * f);
                }
    }
    free(t);
    return 0;
}

EXPORT int32_t imr_rgbcgain(int32_t method, const uint8_t *ri, const uint8_t *gi, const uint8_t *bi,
                            uint8_t *ro, uint8_t *go, uint8_t *bo, int32_t w, int32_t h, const CGAINPAR *p)
{
    uint8_t *o[3] = {ro, go, bo};
    int rc;
    if (method != 921 || w <= 0 || h <= 0 || !p) return imr_fail(IMR_EARG);
    for (long i = 0; i < (long)w * h; i++) {
        double c[3] = {ri[i] / 255.0, gi[i] / 255.0, bi[i] / 255.0};
        cgain_px(c, p);
        for (int k = 0; k < 3; k++) c[k] *= 255;
        if (p->skycolorON) hsvrep(c, &p->skycolor);
        if (p->skincolorON) hsvrep(c, &p->skincolor);
        ro[i] = imr_clamp(c[0]); go[i] = imr_clamp(c[1]); bo[i] = imr_clamp(c[2]);
    }
    return (rc = cgain_nbr(o, w, h, p)) ? imr_fail(rc) : 0;
}

EXPORT int32_t imr_bmp24cgain(int32_t method, const char *fnin, const char *fnout, const CGAINPAR *p)
{
    int w, h, rc;
    uint8_t *r, *g, *b;
    if ((rc = imr_bmp_planes(fnin, &w, &h, &r, &g, &b))) return rc;
    if (!(rc = imr_rgbcgain(method, r, g, b, r, g, b, w, h, p))) rc = imr_bmp24_save(fnout, w, h, r, g, b);
    free(r);
    return rc;
}

/* ---------------- colour-to-colour replacement ---------------- */
/* Match rule: V = max(r,g,b) in [v1, v4] and 1024*cos(pixel, reference) >= correl1. */
static int c2cmatch(const C2CPAR *p, int r, int g, int b)
{
    int v = MAX3(r, g, b);
    return v >= p->v1 && v <= p->v4 && cos1024(r, g, b, p->rav, p->gav, p->bav) >= p->correl1;
}

/* 4-connected flood of the pixels with m[i] == from, starting at s, set to to. Returns the count
 * and whether the region touches the border. */
static long flood(uint8_t *m, int w, int h, long s, int from, int to, long *stack, int *border)
{
    long n = 0, sp = 0;
    *border = 0;
    m[s] = to; stack[sp++] = s;
    while (sp) {
        long i = stack[--sp], x = i % w, y = i / w, nb[4] = {i - 1, i + 1, i - w, i + w};
        int ok[4] = {x > 0, x < w - 1, y > 0, y < h - 1};
        n++;
        if (!ok[0] || !ok[1] || !ok[2] || !ok[3]) *border = 1;
        for (int k = 0; k < 4; k++) if (ok[k] && m[nb[k]] == from) m[nb[k]] = to, stack[sp++] = nb[k];
    }
    return n;
}

/* c2cType 0: every matching pixel -> target; 1: matching pixels 4-connected to the click -> target;
 * 2: those -> restored from corg. delisopixs > 0: unselected regions smaller than it that do not
 * touch the border (so enclosed by the selection) join it. rgbp1m1 1/2/3: unselected pixels equal
 * to the target colour get R/G/B +1 (-1 at 255). The mask is built first, so ci == co is allowed. */
EXPORT int32_t imr_col2col(const uint8_t *ri, const uint8_t *gi, const uint8_t *bi, const uint8_t *ai,
                           uint8_t *ro, uint8_t *go, uint8_t *bo, uint8_t *ao,
                           const uint8_t *rg, const uint8_t *gg, const uint8_t *bg, const uint8_t *ag, int32_t w, int32_t h, const C2CPAR *p)
{
    long n = (long)w * h, *stack;
    uint8_t *m;
    int border;
    if (w <= 0 || h <= 0 || !p) return IMR_EARG;
    m = malloc(n); stack = malloc(n * sizeof(long));
    if (!m || !stack) { free(m); free(stack); return IMR_EMEM; }
    for (long i = 0; i < n; i++) m[i] = c2cmatch(p, ri[i], gi[i], bi[i]);     /* 1 = match */
    if (p->c2cType != 0) {                                                      /* keep the click's region */
        long s = (long)p->yclick * w + p->xclick;
        if (p->xclick >= 0 && p->yclick >= 0 && p->xclick < w && p->yclick < h && m[s] == 1) flood(m, w, h, s, 1, 2, stack, &border);
        for (long i = 0; i < n; i++) m[i] = m[i] == 2;
    }
    if (p->delisopixs > 0)
        for (long i = 0; i < n; i++)
            if (m[i] == 0 && flood(m, w, h, i, 0, 3, stack, &border) < p->delisopixs && !border)
                flood(m, w, h, i, 3, 4, stack, &border);                        /* 4 = filled speck */
    for (long i = 0; i < n; i++) {
        if (m[i] == 1 || m[i] == 4) {
            if (p->c2cType == 2) ro[i] = rg[i], go[i] = gg[i], bo[i] = bg[i], ao[i] = ag[i];
            else ro[i] = p->rtar, go[i] = p->gtar, bo[i] = p->btar, ao[i] = p->atar;
            continue;
        }
        ro[i] = ri[i]; go[i] = gi[i]; bo[i] = bi[i]; ao[i] = ai[i];
        if (p->rgbp1m1 >= 1 && p->rgbp1m1 <= 3 && ri[i] == p->rtar && gi[i] == p->gtar && bi[i] == p->btar) {
            uint8_t *c = p->rgbp1m1 == 1 ? &ro[i] : p->rgbp1m1 == 2 ? &go[i] : &bo[i];
            *c = *c == 255 ? 254 : *c + 1;
        }
    }
    free(m); free(stack);
    return 0;
}

/* Key = the colour csea (B,G,R,A), matched exactly. mode 0 (c2cshrink: the image shrinks): non-key
 * pixels 4-adjacent to a key pixel become the key. mode 1 (c2cswell: the image swells): key pixels
 * 4-adjacent to a non-key pixel are restored from corg. mode 2 (c2cinverse): key -> corg,
 * non-key -> key. */
static int c2cmorph(int mode, const uint8_t *const in[4], uint8_t *const out[4], const uint8_t *const org[4], int w, int h, const COLSEA *k)
{
    long n = (long)w * h;
    uint8_t *key, kc[4];
    if (w <= 0 || h <= 0 || !k || !(key = malloc(n))) return IMR_EARG;
    kc[0] = k->r; kc[1] = k->g; kc[2] = k->b; kc[3] = k->a;
    for (long i = 0; i < n; i++) key[i] = in[0][i] == kc[0] && in[1][i] == kc[1] && in[2][i] == kc[2] && in[3][i] == kc[3];
    for (long i = 0; i < n; i++) {
        long x = i % w, y = i / w;
        int adj = 0, src;                                      /* neighbour with the other state */
        if (x > 0) adj |= key[i - 1] != key[i];
        if (x < w - 1) adj |= key[i + 1] != key[i];
        if (y > 0) adj |= key[i - w] != key[i];
        if (y < h - 1) adj |= key[i + w] != key[i];
        src = mode == 2 ? (key[i] ? 2 : 1) : mode == 0 ? (!key[i] && adj ? 1 : 0) : (key[i] && adj ? 2 : 0);
        for (int c = 0; c < 4; c++) out[c][i] = src == 1 ? kc[c] : src == 2 ? org[c][i] : in[c][i];
    }
    free(key);
    return 0;
}

#define C2CARGS const uint8_t *ri, const uint8_t *gi, const uint8_t *bi, const uint8_t *ai, uint8_t *ro, uint8_t *go, uint8_t *bo, uint8_t *ao
EXPORT int32_t imr_c2cshrink(C2CARGS, int32_t w, int32_t h, const COLSEA *k)
{
    const uint8_t *in[4] = {ri, gi, bi, ai};
    uint8_t *out[4] = {ro, go, bo, ao};
    return c2cmorph(0, in, out, in, w, h, k);
}

EXPORT int32_t imr_c2cswell(C2CARGS, const uint8_t *rg, const uint8_t *gg, const uint8_t *bg, const uint8_t *ag, int32_t w, int32_t h, const COLSEA *k)
{
    const uint8_t *in[4] = {ri, gi, bi, ai}, *org[4] = {rg, gg, bg, ag};
    uint8_t *out[4] = {ro, go, bo, ao};
    return c2cmorph(1, in, out, org, w, h, k);
}

EXPORT int32_t imr_c2cinverse(C2CARGS, const uint8_t *rg, const uint8_t *gg, const uint8_t *bg, const uint8_t *ag, int32_t w, int32_t h, const COLSEA *k)
{
    const uint8_t *in[4] = {ri, gi, bi, ai}, *org[4] = {rg, gg, bg, ag};
    uint8_t *out[4] = {ro, go, bo, ao};
    return c2cmorph(2, in, out, org, w, h, k);
}

/* ---------------- gradation ---------------- */
/* Linear gradient across the band between the line P1-P2 (t = 0) and the parallel line through P3
 * (t = 1). Alpha goes from c1.a to c2.a; RGB from c1 (or the pixel's own, if coltype bit 1 is off)
 * to c2 (or the pixel's own, bit 2). Pixels outside the band are unchanged. */
EXPORT int32_t imr_gradatearea(uint8_t *im, int32_t stride, int32_t w, int32_t h, int32_t coltype, BGRACOL c1, BGRACOL c2,
                               int32_t x1, int32_t y1, int32_t x2, int32_t y2, int32_t x3, int32_t y3)
{
    double nx = -(double)(y2 - y1), ny = x2 - x1, den = (x3 - x1) * nx + (y3 - y1) * ny;
    if (!im || w <= 0 || h <= 0 || den == 0) return IMR_EARG;
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            double t = ((x - x1) * nx + (y - y1) * ny) / den;
            uint8_t *p = im + y * stride + 4 * x;
            if (t < 0 || t > 1) continue;
            double e1[3] = {coltype & 1 ? c1.b : p[0], coltype & 1 ? c1.g : p[1], coltype & 1 ? c1.r : p[2]};
            double e2[3] = {coltype & 2 ? c2.b : p[0], coltype & 2 ? c2.g : p[1], coltype & 2 ? c2.r : p[2]};
            for (int k = 0; k < 3; k++) p[k] = imr_clamp(e1[k] + (e2[k] - e1[k]) * t);
            p[3] = imr_clamp(c1.a + (c2.a - c1.a) * t);
        }
    return 0;
}

/* ---------------- filters ---------------- */
static long refl(long v, long n) { if (n == 1) return 0; while (v < 0 || v >= n) v = v < 0 ? -v : 2 * (n - 1) - v; return v; }

/* In place: a pixel whose luma differs from all 8 neighbours by more than isomax takes the
 * per-channel median of those neighbours. */
EXPORT int32_t imr_remove_yisolatedpoints(int32_t isomax, int32_t w, int32_t h, uint8_t *r, uint8_t *g, uint8_t *b)
{
    long n = (long)w * h;
    uint8_t *t, *c[3] = {r, g, b};
    float *y;
    if (w < 3 || h < 3 || isomax < 0) return IMR_EARG;
    t = malloc(3 * n); y = malloc(n * sizeof(float));
    if (!t || !y) { free(t); free(y); return IMR_EMEM; }
    for (int k = 0; k < 3; k++) memcpy(t + k * n, c[k], n);
    for (long i = 0; i < n; i++) y[i] = imr_luma(r[i], g[i], b[i]);
    for (long j = 1; j < h - 1; j++)
        for (long i = 1; i < w - 1; i++) {
            long p = j * w + i;
            int iso = 1;
            for (int dy = -1; dy <= 1 && iso; dy++) for (int dx = -1; dx <= 1; dx++)
                if ((dx || dy) && fabsf(y[p] - y[p + dy * w + dx]) <= isomax) { iso = 0; break; }
            if (!iso) continue;
            for (int k = 0; k < 3; k++) {
                int v[9], q = 0;
                for (int dy = -1; dy <= 1; dy++) for (int dx = -1; dx <= 1; dx++) if (dx || dy) v[q++] = t[k * n + p + dy * w + dx];
                sortv(v, 8);
                c[k][p] = (v[3] + v[4] + 1) / 2;
            }
        }
    free(t); free(y);
    return 0;
}

/* General-purpose filter: conv = sum G[j*wf + i] * S(x + i - (wf-1)/2, y + j - (hf-1)/2) with
 * mirrored borders, S = luma (filtercolsel 6: each of R, G, B); v = filteroffset + conv/filterdiv
 * (filaddsubt > 0: S + conv/div, < 0: S - conv/div); then the LUT, piecewise linear through (0,0),
 * the ascending (lutin, lutout) points and (255,255); colsel other than 6 writes R = G = B.
 * filremisopthre > 0 then removes isolated points with that threshold. */
EXPORT int32_t imr_filgenpurp(const uint8_t *ri, const uint8_t *gi, const uint8_t *bi, uint8_t *ro, uint8_t *go, uint8_t *bo,
                              int32_t w, int32_t h, const FILTERPAR *f)
{
    long n = (long)w * h;
    int wf, hf, nc, div, px[8], py[8], np = 0;
    uint8_t lut[256], *src, *out[3] = {ro, go, bo};
    if (!f || w <= 0 || h <= 0 || (wf = f->wfilter) < 1 || (hf = f->hfilter) < 1 || wf * hf > 64) return imr_fail(IMR_EARG);
    div = f->filterdiv > 0 ? f->filterdiv : 1;
    nc = f->filtercolsel == 6 ? 3 : 1;
    px[np] = 0; py[np++] = 0;
    for (int k = 0; k < 6; k++)
        if (f->lutin[k] > px[np - 1] && f->lutin[k] < 255) px[np] = f->lutin[k], py[np++] = f->lutout[k];
    px[np] = 255; py[np++] = 255;
    for (int v = 0, k = 1; v < 256; v++) {
        while (v > px[k]) k++;
        lut[v] = imr_clamp(py[k - 1] + (double)(py[k] - py[k - 1]) * (v - px[k - 1]) / (px[k] - px[k - 1]));
    }
    if (!(src = malloc(3 * n))) return imr_fail(IMR_EMEM);
    for (long i = 0; i < n; i++)
        if (nc == 3) src[i] = ri[i], src[n + i] = gi[i], src[2 * n + i] = bi[i];
        else src[i] = imr_clamp(imr_luma(ri[i], gi[i], bi[i]));
    for (int c = 0; c < nc; c++)
        for (long y = 0; y < h; y++)
            for (long x = 0; x < w; x++) {
                const uint8_t *s = src + c * n;
                long conv = 0;
                double v;
                for (int j = 0; j < hf; j++) {
                    long yy = refl(y + j - (hf - 1) / 2, h) * w;
                    for (int i = 0; i < wf; i++) conv += (long)f->G[j * wf + i] * s[yy + refl(x + i - (wf - 1) / 2, w)];
                }
                v = f->filaddsubt > 0 ? s[y * w + x] + (double)conv / div : f->filaddsubt < 0 ? s[y * w + x] - (double)conv / div
                  : f->filteroffset + (double)conv / div;
                uint8_t o = lut[imr_clamp(v)];
                if (nc == 3) out[c][y * w + x] = o;
                else ro[y * w + x] = go[y * w + x] = bo[y * w + x] = o;
            }
    free(src);
    if (f->filremisopthre > 0 && w >= 3 && h >= 3) imr_remove_yisolatedpoints(f->filremisopthre, w, h, ro, go, bo);
    return 0;
}

EXPORT int32_t imr_bmp24filgenpurp(const char *fnin, const char *fnout, const FILTERPAR *f)
{
    int w, h, rc;
    uint8_t *r, *g, *b, *o;
    if ((rc = imr_bmp_planes(fnin, &w, &h, &r, &g, &b))) return imr_fail(rc);
    if (!(o = malloc(3L * w * h))) rc = IMR_EMEM;
    else if (!(rc = imr_filgenpurp(r, g, b, o, o + (long)w * h, o + 2L * w * h, w, h, f)))
        rc = imr_bmp24_save(fnout, w, h, o, o + (long)w * h, o + 2L * w * h);
    free(o); free(r);
    return rc ? imr_fail(rc) : 0;
}
