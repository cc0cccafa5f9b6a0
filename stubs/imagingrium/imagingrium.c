/* Stand-in for the native image library "imagingrium" of this program (the original engine is not
 * available). A small C replacement of the 61 entry points declared in src/imrDLLcallModule.vb,
 * exported under plain names (imr_init, ...); src/App.config maps the decorated aliases to them.
 * This file: licence refusal, messages, file checks and BMP/ICO files, copies, scaling, pixel
 * format conversion, rotation, histograms and small maths. Colour work and filters: imrcolor.c.
 * Planes are w*h bytes, top row first; bitmap data is B,G,R,A rows at a stride. 0 = success,
 * negative = error. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <math.h>
#include "imr.h"

/* ---------------- messages and culture ---------------- */
static char imsg[1025];
static int cul_ja;
double imr_yk[3] = {0.299, 0.587, 0.114};

static const struct { int code; const char *en, *ja; } msgs[] = {
    {IMR_EARG, "imagingrium: invalid argument or image size.", "imagingrium: 引数または画像サイズが不正です。"},
    {IMR_EOPEN, "imagingrium: cannot open or read the file.", "imagingrium: ファイルを開けないか読めません。"},
    {IMR_EFORMAT, "imagingrium: unsupported or corrupt image file.", "imagingrium: 対応していないか壊れた画像ファイルです。"},
    {IMR_EWRITE, "imagingrium: cannot write the file.", "imagingrium: ファイルを書き込めません。"},
    {IMR_ESIZE, "imagingrium: the image size does not match the file.", "imagingrium: 画像サイズがファイルと一致しません。"},
    {IMR_EMEM, "imagingrium: out of memory.", "imagingrium: メモリが不足しています。"},
    {IMR_ELICENSE, "imagingrium: the license was not accepted. This engine is a stand-in and grants no license.",
     "imagingrium: ライセンスが認められません。この代替エンジンはライセンスを発行しません。"},
};

/* Store the message of a code (in the current culture) and return the code. */
int imr_fail(int code)
{
    for (size_t i = 0; i < sizeof msgs / sizeof msgs[0]; i++)
        if (msgs[i].code == code) { snprintf(imsg, sizeof imsg, "%s", cul_ja ? msgs[i].ja : msgs[i].en); return code; }
    snprintf(imsg, sizeof imsg, cul_ja ? "imagingrium: エラー %d" : "imagingrium: error %d", code);
    return code;
}

EXPORT int32_t imr_culture(const char *cul)
{
    cul_ja = cul && strncmp(cul, "ja", 2) == 0;
    return 0;
}

/* The licence check of this engine: it always refuses, whatever it is given. */
EXPORT int32_t imr_init(const char *licenseowner, const char *fnlic)
{
    (void)licenseowner; (void)fnlic;
    return imr_fail(IMR_ELICENSE);
}

/* Copies the pending message (UTF-8) into st, clears it, returns its length in characters. */
EXPORT int32_t imr_dllmsgread(char *st)
{
    int n = 0;
    if (!st) return 0;
    strcpy(st, imsg);
    for (const unsigned char *p = (const unsigned char *)imsg; *p; p++) n += (*p & 0xC0) != 0x80;
    imsg[0] = 0;
    return n;
}

/* ---------------- file helpers ---------------- */
/* Paths may carry '\' that the program added; retry with '/'. */
FILE *imr_fopen(const char *fn, const char *mode)
{
    FILE *f;
    char buf[4096];
    if (!fn || !*fn) return NULL;
    if ((f = fopen(fn, mode))) return f;
    if (!strchr(fn, '\\') || strlen(fn) >= sizeof buf) return NULL;
    strcpy(buf, fn);
    for (char *p = buf; *p; p++) if (*p == '\\') *p = '/';
    return fopen(buf, mode);
}

static uint8_t *readall(const char *fn, long *len)
{
    FILE *f = imr_fopen(fn, "rb");
    uint8_t *d = NULL;
    if (!f) return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (*len = ftell(f)) > 0 && fseek(f, 0, SEEK_SET) == 0
        && (d = malloc(*len)) && fread(d, 1, *len, f) != (size_t)*len) { free(d); d = NULL; }
    fclose(f);
    return d;
}

static unsigned le16(const uint8_t *p) { return p[0] | p[1] << 8; }
static uint32_t le32(const uint8_t *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static unsigned be16(const uint8_t *p) { return p[0] << 8 | p[1]; }
static uint32_t be32(const uint8_t *p) { return (uint32_t)p[0] << 24 | p[1] << 16 | p[2] << 8 | p[3]; }
static void put16(uint8_t *p, unsigned v) { p[0] = v; p[1] = v >> 8; }
static void put32(uint8_t *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

static int setwh(int32_t *wim, int32_t *him, long w, long h)
{
    if (w <= 0 || h <= 0) { if (wim) *wim = 0; if (him) *him = 0; return IMR_EFORMAT; }
    if (wim) *wim = w;
    if (him) *him = h;
    return 0;
}

/* ---------------- header checks (silent: no message) ---------------- */
EXPORT int32_t imr_jpgcheck(const char *fn, int32_t *wim, int32_t *him)
{
    FILE *f = imr_fopen(fn, "rb");
    uint8_t b[8];
    int c, rc = IMR_EFORMAT;
    if (!f) return setwh(wim, him, 0, 0), IMR_EOPEN;
    if (fread(b, 1, 2, f) == 2 && b[0] == 0xFF && b[1] == 0xD8)
        for (;;) {                                   /* walk the markers up to the first SOFn */
            while ((c = fgetc(f)) != EOF && c != 0xFF) ;
            while (c == 0xFF) c = fgetc(f);
            if (c == EOF || c == 0xD9 || c == 0xDA) break;
            if (c == 0x01 || (c >= 0xD0 && c <= 0xD8)) continue;
            if (fread(b, 1, 2, f) != 2) break;
            if (c >= 0xC0 && c <= 0xCF && c != 0xC4 && c != 0xC8 && c != 0xCC) {
                if (fread(b, 1, 5, f) == 5) rc = setwh(wim, him, be16(b + 3), be16(b + 1));
                break;
            }
            if (be16(b) < 2 || fseek(f, be16(b) - 2, SEEK_CUR)) break;
        }
    fclose(f);
    if (rc) setwh(wim, him, 0, 0);
    return rc;
}

static int headcheck(const char *fn, uint8_t *b, int n)
{
    FILE *f = imr_fopen(fn, "rb");
    int k;
    if (!f) return IMR_EOPEN;
    k = fread(b, 1, n, f);
    fclose(f);
    return k;
}

EXPORT int32_t imr_gifcheck(const char *fn, int32_t *wim, int32_t *him)
{
    uint8_t b[10];
    int k = headcheck(fn, b, 10);
    if (k < 10 || memcmp(b, "GIF8", 4)) return setwh(wim, him, 0, 0), k < 0 ? k : IMR_EFORMAT;
    return setwh(wim, him, le16(b + 6), le16(b + 8));
}

EXPORT int32_t imr_pngcheck(const char *fn, int32_t *wim, int32_t *him)
{
    uint8_t b[24];
    int k = headcheck(fn, b, 24);
    if (k < 24 || memcmp(b, "\x89PNG\r\n\x1a\n", 8) || memcmp(b + 12, "IHDR", 4))
        return setwh(wim, him, 0, 0), k < 0 ? k : IMR_EFORMAT;
    return setwh(wim, him, be32(b + 16), be32(b + 20));
}

EXPORT int32_t imr_tifcheck(const char *fn, int32_t *wim, int32_t *him)
{
    long len, w = 0, h = 0;
    uint8_t *d = readall(fn, &len);
    int mm;
    if (!d) return setwh(wim, him, 0, 0), IMR_EOPEN;
    mm = len > 8 && !memcmp(d, "MM\0*", 4);
    if (len > 8 && (mm || !memcmp(d, "II*\0", 4))) {
        uint32_t off = mm ? be32(d + 4) : le32(d + 4), n;
        if (off + 2 <= (uint32_t)len) {
            n = mm ? be16(d + off) : le16(d + off);
            for (uint32_t i = 0; i < n && off + 2 + 12 * (i + 1) <= (uint32_t)len; i++) {
                uint8_t *e = d + off + 2 + 12 * i;
                unsigned tag = mm ? be16(e) : le16(e), type = mm ? be16(e + 2) : le16(e + 2);
                long v = type == 3 ? (mm ? be16(e + 8) : le16(e + 8)) : type == 4 ? (long)(mm ? be32(e + 8) : le32(e + 8)) : 0;
                if (tag == 256) w = v;
                if (tag == 257) h = v;
            }
        }
    }
    free(d);
    return setwh(wim, him, w, h);
}

/* ICO: report the entry Mono's Icon(path) picks: 32x32 if present, else the largest. */
EXPORT int32_t imr_icocheck(const char *fn, int32_t *wim, int32_t *him)
{
    long len, w = 0, h = 0;
    uint8_t *d = readall(fn, &len);
    if (!d) return setwh(wim, him, 0, 0), IMR_EOPEN;
    if (len >= 6 && le16(d) == 0 && le16(d + 2) == 1) {
        unsigned n = le16(d + 4);
        for (unsigned i = 0; i < n && 6 + 16 * (i + 1) <= (unsigned long)len; i++) {
            long ew = d[6 + 16 * i] ? d[6 + 16 * i] : 256, eh = d[7 + 16 * i] ? d[7 + 16 * i] : 256;
            if (w == 32 && h == 32) break;
            if ((ew == 32 && eh == 32) || ew * eh > w * h) w = ew, h = eh;
        }
    }
    free(d);
    return setwh(wim, him, w, h);
}

/* ---------------- BMP ---------------- */
/* Decodes a 24- or 32-bit BMP (BI_RGB, or BITFIELDS with 8-bit masks) into a top-down B,G,R,A
 * buffer. Returns 0 or a negative code. */
static int bmp_load(const char *fn, int *w, int *h, int *bits, double *xdpi, double *ydpi, uint8_t **out)
{
    long len;
    uint8_t *d = readall(fn, &len), *px;
    uint32_t hs, comp, off, mask[4] = {0xFF0000, 0xFF00, 0xFF, 0xFF000000};
    int sh[4], ord[4] = {2, 1, 0, 3}, bpp, W, H, stride, anya = 0;
    if (!d) return IMR_EOPEN;
    if (len < 54 || d[0] != 'B' || d[1] != 'M' || (hs = le32(d + 14)) < 40 || 14 + hs > (uint32_t)len) { free(d); return IMR_EFORMAT; }
    W = (int32_t)le32(d + 18); H = (int32_t)le32(d + 22); bpp = le16(d + 28); comp = le32(d + 30); off = le32(d + 10);
    *bits = bpp;
    if (xdpi) *xdpi = le32(d + 38) * 0.0254, *ydpi = le32(d + 42) * 0.0254;
    if (bpp == 24 && comp == 0) ;
    else if (bpp == 32 && (comp == 0 || comp == 3 || comp == 6)) {
        if (comp) {
            const uint8_t *m = hs >= 52 ? d + 54 : d + 14 + hs;
            if (m + 12 > d + len) { free(d); return IMR_EFORMAT; }
            for (int k = 0; k < 3; k++) mask[k] = le32(m + 4 * k);
            mask[3] = (hs >= 56 || comp == 6) && m + 16 <= d + len ? le32(m + 12) : 0;
        }
        for (int k = 0; k < 4; k++) {
            sh[k] = 0;
            while (mask[k] && !(mask[k] >> sh[k] & 1)) sh[k]++;
            if (mask[k] && mask[k] >> sh[k] != 0xFF) { free(d); return IMR_EFORMAT; }
        }
    } else { free(d); return IMR_EFORMAT; }
    if (W <= 0 || H == 0 || W > 100000 || abs(H) > 100000) { free(d); return IMR_EFORMAT; }
    *w = W; *h = abs(H);
    stride = (W * bpp / 8 + 3) & ~3;
    if (off + (long)stride * *h > len) { free(d); return IMR_EFORMAT; }
    if (!out) { free(d); return 0; }
    if (!(*out = px = malloc((size_t)W * *h * 4))) { free(d); return IMR_EMEM; }
    for (int y = 0; y < *h; y++) {
        const uint8_t *s = d + off + (size_t)stride * (H > 0 ? *h - 1 - y : y);
        for (int x = 0; x < W; x++, px += 4)
            if (bpp == 24) px[0] = s[3 * x], px[1] = s[3 * x + 1], px[2] = s[3 * x + 2], px[3] = 255;
            else {
                uint32_t v = le32(s + 4 * x);
                for (int k = 0; k < 4; k++) px[k] = mask[ord[k]] ? v >> sh[ord[k]] & 255 : 255;
                anya |= px[3];
            }
    }
    if (bpp == 32 && !anya)                 /* all alpha 0: a 32-bit file from software that ignores alpha */
        for (long i = 0; i < (long)W * *h; i++) (*out)[4 * i + 3] = 255;
    free(d);
    return 0;
}

/* Writes planes (a may be NULL) as a bottom-up 24- or 32-bit BI_RGB BMP. */
static int bmp_save(const char *fn, int w, int h, int bits, double xdpi, double ydpi,
                    const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a, int rstride)
{
    int stride = (w * bits / 8 + 3) & ~3, rc = 0;
    uint8_t hd[54] = {'B', 'M'}, *row;
    FILE *f;
    if (w <= 0 || h <= 0 || !r || !g || !b) return IMR_EARG;
    if (!(row = calloc(stride, 1))) return IMR_EMEM;
    if (!(f = imr_fopen(fn, "wb"))) { free(row); return IMR_EWRITE; }
    put32(hd + 2, 54 + (uint32_t)stride * h); put32(hd + 10, 54); put32(hd + 14, 40);
    put32(hd + 18, w); put32(hd + 22, h); put16(hd + 26, 1); put16(hd + 28, bits);
    put32(hd + 34, (uint32_t)stride * h);
    put32(hd + 38, (uint32_t)lround((xdpi > 0 ? xdpi : 96) / 0.0254)); put32(hd + 42, (uint32_t)lround((ydpi > 0 ? ydpi : 96) / 0.0254));
    if (fwrite(hd, 1, 54, f) != 54) rc = IMR_EWRITE;
    for (int y = h - 1; y >= 0 && !rc; y--) {
        long o = (long)y * rstride;
        for (int x = 0, k = 0; x < w; x++) {
            row[k++] = b[o + x]; row[k++] = g[o + x]; row[k++] = r[o + x];
            if (bits == 32) row[k++] = a ? a[o + x] : 255;
        }
        if (fwrite(row, 1, stride, f) != (size_t)stride) rc = IMR_EWRITE;
    }
    if (fclose(f)) rc = IMR_EWRITE;
    free(row);
    return rc;
}

EXPORT int32_t imr_bmp24and32check(const char *fn, int32_t *wim, int32_t *him, int32_t *bits)
{
    long len;
    uint8_t d[54];
    FILE *f = imr_fopen(fn, "rb");
    int w, h, bb = 0, rc;
    if (bits) *bits = 0;
    if (!f) return setwh(wim, him, 0, 0), IMR_EOPEN;
    len = fread(d, 1, 54, f);
    fclose(f);
    if (len < 30 || d[0] != 'B' || d[1] != 'M') return setwh(wim, him, 0, 0), IMR_EFORMAT;
    if (le32(d + 14) == 12) { if (bits) *bits = le16(d + 24); return setwh(wim, him, le16(d + 18), le16(d + 20)); }
    if (len < 54) return setwh(wim, him, 0, 0), IMR_EFORMAT;
    bb = le16(d + 28);
    if (bb == 32 && bmp_load(fn, &w, &h, &bb, NULL, NULL, NULL)) bb = 0;   /* 32 only if bmp32read decodes it */
    if (bits) *bits = bb;
    rc = setwh(wim, him, (int32_t)le32(d + 18), labs((long)(int32_t)le32(d + 22)));
    return bb ? rc : IMR_EFORMAT;
}

static int bmp_to_planes(const char *fn, int x0, int y0, int w, int h, int exact, int bitsok,
                         float *xdpi, float *ydpi, uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a)
{
    int W, H, bits, rc;
    double xd, yd;
    uint8_t *px;
    if (w <= 0 || h <= 0 || x0 < 0 || y0 < 0 || !r || !g || !b) return IMR_EARG;
    if ((rc = bmp_load(fn, &W, &H, &bits, &xd, &yd, &px))) return rc;
    if (bitsok && bits != bitsok) { free(px); return IMR_EFORMAT; }
    if ((exact && (W != w || H != h)) || x0 + w > W || y0 + h > H) { free(px); return IMR_ESIZE; }
    for (int y = 0; y < h; y++)
        for (int x = 0; x < w; x++) {
            const uint8_t *p = px + 4 * ((size_t)(y0 + y) * W + x0 + x);
            long i = (long)y * w + x;
            b[i] = p[0]; g[i] = p[1]; r[i] = p[2];
            if (a) a[i] = p[3];
        }
    if (xdpi) { *xdpi = xd > 0 ? xd : 96; *ydpi = yd > 0 ? yd : 96; }
    free(px);
    return 0;
}

EXPORT int32_t imr_bmp32read(const char *fn, int32_t w, int32_t h, float *xdpi, float *ydpi,
                             uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a)
{
    int rc = bmp_to_planes(fn, 0, 0, w, h, 1, 32, xdpi, ydpi, r, g, b, a);
    return rc ? imr_fail(rc) : 0;
}

EXPORT int32_t imr_bmp32write(const char *fn, int32_t w, int32_t h, float *xdpi, float *ydpi,
                              const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a)
{
    int rc = bmp_save(fn, w, h, 32, xdpi ? *xdpi : 96, ydpi ? *ydpi : 96, r, g, b, a, w);
    return rc ? imr_fail(rc) : 0;
}

EXPORT int32_t imr_bmp24read(const char *fn, int32_t x0, int32_t y0, int32_t w, int32_t h, uint8_t *r, uint8_t *g, uint8_t *b)
{
    return bmp_to_planes(fn, x0, y0, w, h, 0, 0, NULL, NULL, r, g, b, NULL);
}

EXPORT int32_t imr_bmp24write(const char *fn, int32_t w, int32_t h, const uint8_t *r, const uint8_t *g, const uint8_t *b)
{
    int rc = bmp_save(fn, w, h, 24, 96, 96, r, g, b, NULL, w);
    return rc ? imr_fail(rc) : 0;
}

/* Loads a whole 24/32-bit BMP into three planes (allocated in one block; free(*r)). */
int imr_bmp_planes(const char *fn, int *w, int *h, uint8_t **r, uint8_t **g, uint8_t **b)
{
    int bits, rc;
    uint8_t *px, *m;
    if ((rc = bmp_load(fn, w, h, &bits, NULL, NULL, &px))) return rc;
    size_t n = (size_t)*w * *h;
    if (!(m = malloc(3 * n))) { free(px); return IMR_EMEM; }
    *r = m; *g = m + n; *b = m + 2 * n;
    for (size_t i = 0; i < n; i++) m[i] = px[4 * i + 2], m[n + i] = px[4 * i + 1], m[2 * n + i] = px[4 * i];
    free(px);
    return 0;
}

int imr_bmp24_save(const char *fn, int w, int h, const uint8_t *r, const uint8_t *g, const uint8_t *b)
{
    return bmp_save(fn, w, h, 24, 96, 96, r, g, b, NULL, w);
}

/* Copies the rectangle (x0, y0, wout, hout) of a 24/32-bit BMP into a new 24-bit BMP. */
EXPORT int32_t imr_bmp24framing(const char *fnin, const char *fnout, int32_t x0, int32_t y0, int32_t wout, int32_t hout)
{
    int w, h, rc;
    uint8_t *r, *g, *b;
    if (wout <= 0 || hout <= 0 || x0 < 0 || y0 < 0) return IMR_EARG;
    if ((rc = imr_bmp_planes(fnin, &w, &h, &r, &g, &b))) return rc;
    if (x0 + wout > w || y0 + hout > h) rc = IMR_ESIZE;
    else { long o = (long)y0 * w + x0; rc = bmp_save(fnout, wout, hout, 24, 96, 96, r + o, g + o, b + o, NULL, w); }
    free(r);
    return rc;
}

/* One-image 32-bit .ico: ICONDIR, one entry, BITMAPINFOHEADER (height doubled), XOR image
 * bottom-up B,G,R,A, AND mask (1 bpp, bit set where A = 0). */
EXPORT int32_t imr_im2icofile(const uint8_t *im, int32_t stride, int32_t w, int32_t h, const char *fn)
{
    int mstride = ((w + 31) / 32) * 4;
    long size = 40 + 4L * w * h + (long)mstride * h, k = 0;
    uint8_t *d;
    FILE *f;
    int rc = 0;
    if (!im || w <= 0 || h <= 0 || w > 256 || h > 256 || stride < 4 * w) return IMR_EARG;
    if (!(d = calloc(22 + size, 1))) return IMR_EMEM;
    put16(d + 2, 1); put16(d + 4, 1);
    d[6] = w & 255; d[7] = h & 255; put16(d + 10, 1); put16(d + 12, 32); put32(d + 14, size); put32(d + 18, 22);
    k = 22;
    put32(d + k, 40); put32(d + k + 4, w); put32(d + k + 8, 2 * h); put16(d + k + 12, 1); put16(d + k + 14, 32);
    put32(d + k + 20, size - 40);
    k += 40;
    for (int y = h - 1; y >= 0; y--, k += 4L * w) memcpy(d + k, im + (long)y * stride, 4L * w);
    for (int y = h - 1; y >= 0; y--, k += mstride)
        for (int x = 0; x < w; x++)
            if (im[(long)y * stride + 4 * x + 3] == 0) d[k + x / 8] |= 0x80 >> (x & 7);
    if (!(f = imr_fopen(fn, "wb"))) rc = IMR_EWRITE;
    else { if (fwrite(d, 1, 22 + size, f) != (size_t)(22 + size)) rc = IMR_EWRITE; if (fclose(f)) rc = IMR_EWRITE; }
    free(d);
    return rc;
}

/* ---------------- scaling and display ---------------- */
#define P4IN const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a
#define P4OUT uint8_t *ro, uint8_t *go, uint8_t *bo, uint8_t *ao

/* Area-average (box) reduction: output pixel i covers source columns [i*w/wz, (i+1)*w/wz),
 * at least one column; likewise rows. Also serves as nearest neighbour when enlarging. */
EXPORT int32_t imr_reduce_simple(P4IN, P4OUT, int32_t w, int32_t h, int32_t wz, int32_t hz)
{
    const uint8_t *in[4] = {r, g, b, a};
    uint8_t *out[4] = {ro, go, bo, ao};
    if (w <= 0 || h <= 0 || wz <= 0 || hz <= 0) return imr_fail(IMR_EARG);
    for (int j = 0; j < hz; j++) {
        long y0 = (long)j * h / hz, y1 = (long)(j + 1) * h / hz;
        if (y1 <= y0) y1 = y0 + 1;
        for (int i = 0; i < wz; i++) {
            long x0 = (long)i * w / wz, x1 = (long)(i + 1) * w / wz, n;
            if (x1 <= x0) x1 = x0 + 1;
            n = (x1 - x0) * (y1 - y0);
            for (int c = 0; c < 4; c++) {
                long s = 0;
                for (long y = y0; y < y1; y++)
                    for (long x = x0; x < x1; x++) s += in[c][y * w + x];
                out[c][(long)j * wz + i] = (s + n / 2) / n;
            }
        }
    }
    return 0;
}

EXPORT int32_t imr_reduce_subsamp(P4IN, P4OUT, int32_t w, int32_t h, int32_t wz, int32_t hz)
{
    const uint8_t *in[4] = {r, g, b, a};
    uint8_t *out[4] = {ro, go, bo, ao};
    if (w <= 0 || h <= 0 || wz <= 0 || hz <= 0) return imr_fail(IMR_EARG);
    for (int j = 0; j < hz; j++) {
        long y = (2L * j + 1) * h / (2L * hz);
        for (int i = 0; i < wz; i++) {
            long x = (2L * i + 1) * w / (2L * wz);
            for (int c = 0; c < 4; c++) out[c][(long)j * wz + i] = in[c][y * w + x];
        }
    }
    return 0;
}

static int nsamp(int w, int start, int n) { return w <= start ? 0 : (w - start + n - 1) / n; }

EXPORT int32_t imr_disp_reduced_size(int32_t w, int32_t h, int32_t n, int32_t xs, int32_t ys, int32_t *wr, int32_t *hr)
{
    if (n <= 0 || xs < 0 || ys < 0) { *wr = *hr = 0; return IMR_EARG; }
    *wr = nsamp(w, xs, n);
    *hr = nsamp(h, ys, n);
    return 0;
}

/* out(i, j) = in(xs + i*n, ys + j*n), the size given by imr_disp_reduced_size. */
EXPORT int32_t imr_disp_reduce(P4IN, P4OUT, int32_t w, int32_t h, int32_t n, int32_t xs, int32_t ys)
{
    const uint8_t *in[4] = {r, g, b, a};
    uint8_t *out[4] = {ro, go, bo, ao};
    int wr, hr;
    if (imr_disp_reduced_size(w, h, n, xs, ys, &wr, &hr) || wr < 1 || hr < 1) return IMR_EARG;
    for (int c = 0; c < 4; c++)
        for (int j = 0; j < hr; j++)
            for (int i = 0; i < wr; i++) out[c][(long)j * wr + i] = in[c][(long)(ys + j * n) * w + xs + i * n];
    return 0;
}

/* Zoom of the region at (X, Y) into a w x h output. zoompar > 1 enlarges (each source pixel
 * repeated zoompar times); zoompar < -1 reduces by n = -zoompar, averaging the samples taken every
 * xsamp/ysamp pixels inside each n x n block. Source pixels outside the image read as 0. */
EXPORT int32_t imr_zooming(P4IN, P4OUT, int32_t worg, int32_t horg, int32_t X, int32_t Y, int32_t w, int32_t h,
                           int32_t zoompar, int32_t xsamp, int32_t ysamp)
{
    const uint8_t *in[4] = {r, g, b, a};
    uint8_t *out[4] = {ro, go, bo, ao};
    int n = zoompar < -1 ? -zoompar : 1, z = zoompar > 1 ? zoompar : 1;
    if (xsamp < 1) xsamp = 1;
    if (ysamp < 1) ysamp = 1;
    if (worg <= 0 || horg <= 0 || w <= 0 || h <= 0 || zoompar == 0) return imr_fail(IMR_EARG);
    for (int j = 0; j < h; j++)
        for (int i = 0; i < w; i++)
            for (int c = 0; c < 4; c++) {
                long s = 0, cnt = 0;
                for (int q = 0; q < n; q += ysamp)
                    for (int p = 0; p < n; p += xsamp, cnt++) {
                        long x = X + (long)i * n / z + p, y = Y + (long)j * n / z + q;
                        if (z > 1) x = X + i / z, y = Y + j / z;
                        if (x >= 0 && y >= 0 && x < worg && y < horg) s += in[c][y * worg + x];
                    }
                out[c][(long)j * w + i] = (s + cnt / 2) / cnt;
            }
    return 0;
}

/* ---------------- copies ---------------- */
/* out[j*wout + i] = in[(yin+j)*win + xin + i], clipped (outside = 0); in == out allowed. */
static int roi(const void *pin, void *pout, int es, int win, int hin, int xin, int yin, int wout, int hout)
{
    const uint8_t *in = pin;
    uint8_t *out = pout, *tmp = NULL;
    if (!pin || !pout || wout <= 0 || hout <= 0 || win <= 0 || hin <= 0) return IMR_EARG;
    if (pin == pout) {
        if (xin == 0 && yin == 0 && wout == win && hout == hin) return 0;
        if (!(tmp = malloc((size_t)win * hin * es))) return IMR_EMEM;
        memcpy(tmp, pin, (size_t)win * hin * es);
        in = tmp;
    }
    for (int j = 0; j < hout; j++) {
        uint8_t *o = out + (size_t)j * wout * es;
        long y = yin + j;
        memset(o, 0, (size_t)wout * es);
        if (y < 0 || y >= hin) continue;
        int i0 = xin < 0 ? -xin : 0, i1 = win - xin < wout ? win - xin : wout;
        if (i1 > i0) memcpy(o + (size_t)i0 * es, in + ((size_t)y * win + xin + i0) * es, (size_t)(i1 - i0) * es);
    }
    free(tmp);
    return 0;
}

EXPORT int32_t imr_roibyte(const uint8_t *in, uint8_t *out, int32_t win, int32_t hin, int32_t xin, int32_t yin, int32_t wout, int32_t hout)
{
    return roi(in, out, 1, win, hin, xin, yin, wout, hout);
}

EXPORT int32_t imr_roi4byte(const int32_t *in, int32_t *out, int32_t win, int32_t hin, int32_t xin, int32_t yin, int32_t wout, int32_t hout)
{
    return roi(in, out, 4, win, hin, xin, yin, wout, hout);
}

/* Pastes (swap = 0) or exchanges (swap = 1) buffer 2 with buffer 1 at (x1, y1), clipped to buffer 1. */
static int paste(uint8_t *const p2[4], int w2, int h2, uint8_t *const p1[4], int w1, int h1, int x1, int y1, int swap)
{
    if (w2 <= 0 || h2 <= 0 || w1 <= 0 || h1 <= 0) return IMR_EARG;
    for (int c = 0; c < 4; c++)
        for (int j = 0; j < h2; j++) {
            long y = y1 + j;
            if (y < 0 || y >= h1) continue;
            for (int i = 0; i < w2; i++) {
                long x = x1 + i;
                if (x < 0 || x >= w1) continue;
                uint8_t *d = &p1[c][y * w1 + x], *s = &p2[c][(long)j * w2 + i], t = *d;
                *d = *s;
                if (swap) *s = t;
            }
        }
    return 0;
}

EXPORT int32_t imr_cbuf2tocbuf1(uint8_t *r2, uint8_t *g2, uint8_t *b2, uint8_t *a2, int32_t w2, int32_t h2,
                                uint8_t *r1, uint8_t *g1, uint8_t *b1, uint8_t *a1, int32_t w1, int32_t h1, int32_t x1, int32_t y1)
{
    uint8_t *p2[4] = {r2, g2, b2, a2}, *p1[4] = {r1, g1, b1, a1};
    return paste(p2, w2, h2, p1, w1, h1, x1, y1, 0);
}

EXPORT int32_t imr_swapcbuf2tocbuf1(uint8_t *r2, uint8_t *g2, uint8_t *b2, uint8_t *a2, int32_t w2, int32_t h2,
                                    uint8_t *r1, uint8_t *g1, uint8_t *b1, uint8_t *a1, int32_t w1, int32_t h1, int32_t x1, int32_t y1)
{
    uint8_t *p2[4] = {r2, g2, b2, a2}, *p1[4] = {r1, g1, b1, a1};
    return paste(p2, w2, h2, p1, w1, h1, x1, y1, 1);
}

/* ---------------- pixel-format conversion ---------------- */
/* Keeps in *t the B,G,R,A of the lowest-alpha pixel seen (first on ties); *best starts at 256. */
static void mina(BGRACOL *t, int *best, uint8_t b, uint8_t g, uint8_t r, uint8_t a)
{
    if (t && a < *best) { *best = a; t->b = b; t->g = g; t->r = r; t->a = a; }
}

EXPORT void imr_dib4byte2rgb(const int32_t *dib, int32_t w, int32_t h, uint8_t *r, uint8_t *g, uint8_t *b)
{
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            uint32_t v = dib[(h - 1 - y) * w + x];
            long i = y * w + x;
            r[i] = v >> 16; g[i] = v >> 8; b[i] = v;
        }
}

EXPORT void imr_dib4byte2argb(const int32_t *dib, int32_t w, int32_t h, uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a, BGRACOL *t)
{
    int best = 256;
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            uint32_t v = dib[(h - 1 - y) * w + x];
            long i = y * w + x;
            r[i] = v >> 16; g[i] = v >> 8; b[i] = v; a[i] = v >> 24;
            mina(t, &best, b[i], g[i], r[i], a[i]);
        }
}

static void planes2int(const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a, BGRACOL *t,
                       int w, int h, int32_t *dst, int bottomup)
{
    int best = 256;
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            long i = y * w + x;
            uint8_t av = a ? a[i] : 255;
            dst[(bottomup ? h - 1 - y : y) * w + x] = (int32_t)((uint32_t)av << 24 | r[i] << 16 | g[i] << 8 | b[i]);
            mina(t, &best, b[i], g[i], r[i], av);
        }
}

EXPORT void imr_rgb2dib4byte(const uint8_t *r, const uint8_t *g, const uint8_t *b, int32_t w, int32_t h, int32_t *dib)
{
    planes2int(r, g, b, NULL, NULL, w, h, dib, 1);
}

EXPORT void imr_argb2dib4byte(const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a, BGRACOL *t, int32_t w, int32_t h, int32_t *dib)
{
    planes2int(r, g, b, a, t, w, h, dib, 1);
}

EXPORT void imr_argb2lockbits4byte(const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a, BGRACOL *t, int32_t w, int32_t h, int32_t *px)
{
    planes2int(r, g, b, a, t, w, h, px, 0);
}

/* Bitmap region (x, y, w, h) -> planes of width w; *t = the lowest-alpha pixel of the region. */
EXPORT int32_t imr_bmpdata2cbuf(const uint8_t *bd, int32_t stride, int32_t wim, int32_t x, int32_t y, int32_t w, int32_t h,
                                uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a, BGRACOL *t)
{
    int best = 256;
    if (!bd || w <= 0 || h <= 0 || x < 0 || y < 0 || x + w > wim) return IMR_EARG;
    for (long j = 0; j < h; j++) {
        const uint8_t *p = bd + (y + j) * (long)stride + 4L * x;
        for (long i = 0; i < w; i++, p += 4) {
            long k = j * w + i;
            b[k] = p[0]; g[k] = p[1]; r[k] = p[2]; a[k] = p[3];
            mina(t, &best, p[0], p[1], p[2], p[3]);
        }
    }
    return 0;
}

EXPORT int32_t imr_bmpdatafromcbuf(uint8_t *bd, int32_t stride, int32_t wim, int32_t x, int32_t y, int32_t w, int32_t h,
                                   const uint8_t *r, const uint8_t *g, const uint8_t *b, const uint8_t *a, BGRACOL *t)
{
    int best = 256;
    if (!bd || w <= 0 || h <= 0 || x < 0 || y < 0 || x + w > wim) return IMR_EARG;
    for (long j = 0; j < h; j++) {
        uint8_t *p = bd + (y + j) * (long)stride + 4L * x;
        for (long i = 0; i < w; i++, p += 4) {
            long k = j * w + i;
            p[0] = b[k]; p[1] = g[k]; p[2] = r[k]; p[3] = a[k];
            mina(t, &best, p[0], p[1], p[2], p[3]);
        }
    }
    return 0;
}

EXPORT int32_t imr_32from8bitim(uint8_t *d32, int32_t s32, int32_t w, int32_t h, const int32_t *pal, int32_t *npaltransp,
                                const uint8_t *d8, int32_t s8)
{
    int n = 0;
    if (!d32 || !d8 || !pal || w <= 0 || h <= 0) return IMR_EARG;
    for (int i = 0; i < 256; i++) n += (uint32_t)pal[i] >> 24 < 255;
    if (npaltransp) *npaltransp = n;
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            uint32_t v = pal[d8[y * s8 + x]];
            uint8_t *p = d32 + y * s32 + 4 * x;
            p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24;
        }
    return 0;
}

/* 32 -> 8 bit by the popularity algorithm: colours are binned with 10 - nvshift bits per channel
 * (clamped 1..6; smaller nvshift = finer), the 256 fullest bins (one slot kept for alpha < 128 when
 * present) become the palette (bin means), and every bin maps to its nearest palette entry. */
EXPORT int32_t imr_32to8bitim(const uint8_t *d32, int32_t s32, int32_t w, int32_t h, int32_t *pal, int32_t *npaltotal,
                              uint8_t *d8, int32_t s8, int32_t nvshift)
{
    int bits = 10 - nvshift, nb, npal = 0, transp = -1;
    if (!d32 || !d8 || !pal || w <= 0 || h <= 0) return IMR_EARG;
    bits = bits < 1 ? 1 : bits > 6 ? 6 : bits;
    nb = 1 << (3 * bits);
    long *cnt = calloc(nb, sizeof(long)), *sum = calloc(3L * nb, sizeof(long));
    int *map = malloc(nb * sizeof(int));
    if (!cnt || !sum || !map) { free(cnt); free(sum); free(map); return IMR_EMEM; }
#define BIN(p) (((p)[2] >> (8 - bits)) << (2 * bits) | ((p)[1] >> (8 - bits)) << bits | (p)[0] >> (8 - bits))
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            const uint8_t *p = d32 + y * s32 + 4 * x;
            if (p[3] < 128) { transp = 0; continue; }
            int k = BIN(p);
            cnt[k]++; sum[3 * k] += p[2]; sum[3 * k + 1] += p[1]; sum[3 * k + 2] += p[0];
        }
    if (transp == 0) pal[npal++] = 0;            /* entry 0: transparent */
    for (int i = npal; i < 256; i++) pal[i] = (int32_t)0xFF000000;
    for (int i = 0; i < nb; i++) map[i] = -1;
    while (npal < 256) {                         /* pick the fullest remaining bins */
        int best = -1;
        for (int k = 0; k < nb; k++) if (cnt[k] > 0 && map[k] < 0 && (best < 0 || cnt[k] > cnt[best])) best = k;
        if (best < 0) break;
        map[best] = npal;
        pal[npal++] = (int32_t)(0xFF000000u | (uint32_t)(sum[3 * best] / cnt[best]) << 16
                                | (uint32_t)(sum[3 * best + 1] / cnt[best]) << 8 | (uint32_t)(sum[3 * best + 2] / cnt[best]));
    }
    for (int k = 0; k < nb; k++)                 /* remaining bins -> nearest palette colour */
        if (cnt[k] > 0 && map[k] < 0) {
            int r = sum[3 * k] / cnt[k], g = sum[3 * k + 1] / cnt[k], b = sum[3 * k + 2] / cnt[k];
            long bd = -1;
            for (int i = transp == 0; i < npal; i++) {
                int dr = (pal[i] >> 16 & 255) - r, dg = (pal[i] >> 8 & 255) - g, db = (pal[i] & 255) - b;
                long d = (long)dr * dr + (long)dg * dg + (long)db * db;
                if (bd < 0 || d < bd) bd = d, map[k] = i;
            }
        }
    for (long y = 0; y < h; y++)
        for (long x = 0; x < w; x++) {
            const uint8_t *p = d32 + y * s32 + 4 * x;
            d8[y * s8 + x] = p[3] < 128 ? 0 : map[BIN(p)];
        }
#undef BIN
    if (npaltotal) *npaltotal = npal;
    free(cnt); free(sum); free(map);
    return 0;
}

/* ---------------- luma, histograms, small maths ---------------- */
EXPORT int32_t imr_rgb2y(int32_t w, int32_t h, const uint8_t *r, const uint8_t *g, const uint8_t *b, uint8_t *y)
{
    if (w <= 0 || h <= 0) return IMR_EARG;
    for (long i = 0; i < (long)w * h; i++) y[i] = imr_clamp(imr_luma(r[i], g[i], b[i]));
    return 0;
}

/* Scales R, G, B by yout/yin, keeping the chroma ratios; a black input becomes grey yout. */
EXPORT int32_t imr_y2rgb(int32_t w, int32_t h, const uint8_t *ri, const uint8_t *gi, const uint8_t *bi,
                         const uint8_t *yi, const uint8_t *yo, uint8_t *ro, uint8_t *go, uint8_t *bo)
{
    if (w <= 0 || h <= 0) return IMR_EARG;
    for (long i = 0; i < (long)w * h; i++) {
        if (!yi[i]) { ro[i] = go[i] = bo[i] = yo[i]; continue; }
        double k = (double)yo[i] / yi[i];
        ro[i] = imr_clamp(ri[i] * k); go[i] = imr_clamp(gi[i] * k); bo[i] = imr_clamp(bi[i] * k);
    }
    return 0;
}

/* Y, R, G, B and S (HSV saturation, (max-min)*255/max) histograms with their peaks. */
EXPORT void imr_yrgbshist(const uint8_t *r, const uint8_t *g, const uint8_t *b, int32_t w, int32_t h, int32_t *yhmax, int32_t *hy,
                          int32_t *rgbhmax, int32_t *hr, int32_t *hg, int32_t *hb, int32_t *shmax, int32_t *hs)
{
    int32_t *hh[5] = {hy, hr, hg, hb, hs};
    for (int k = 0; k < 5; k++) memset(hh[k], 0, 256 * sizeof(int32_t));
    for (long i = 0; i < (long)w * h; i++) {
        int mx = r[i] > g[i] ? r[i] : g[i], mn = r[i] < g[i] ? r[i] : g[i];
        mx = mx > b[i] ? mx : b[i]; mn = mn < b[i] ? mn : b[i];
        hy[imr_clamp(imr_luma(r[i], g[i], b[i]))]++; hr[r[i]]++; hg[g[i]]++; hb[b[i]]++;
        hs[mx ? (mx - mn) * 255 / mx : 0]++;
    }
    *yhmax = *rgbhmax = *shmax = 0;
    for (int i = 0; i < 256; i++) {
        if (hy[i] > *yhmax) *yhmax = hy[i];
        if (hs[i] > *shmax) *shmax = hs[i];
        for (int k = 1; k < 4; k++) if (hh[k][i] > *rgbhmax) *rgbhmax = hh[k][i];
    }
}

EXPORT int32_t imr_histstatistic(int32_t n, const int32_t *hist, double *av, double *sd)
{
    double s = 0, s1 = 0, s2 = 0;
    *av = *sd = 0;
    for (int i = 0; i < n; i++) s += hist[i], s1 += (double)i * hist[i];
    if (n <= 0 || s <= 0) return IMR_EARG;
    *av = s1 / s;
    for (int i = 0; i < n; i++) s2 += (i - *av) * (i - *av) * hist[i];
    *sd = sqrt(s2 / s);
    return 0;
}

/* x*divident/divisor ~= (x*num + toround) >> shift, with the largest shift for which num still
 * fits in numbitavailable bits. */
EXPORT int32_t imr_div2mulshift(int32_t divident, int32_t divisor, int32_t nbits, int32_t *num, int32_t *shift, int32_t *toround)
{
    int s = 0;
    if (divisor <= 0 || divident < 0 || nbits < 1 || nbits > 31) return IMR_EARG;
    if (divident / divisor >= (1L << nbits)) return IMR_EARG;
    while (s < 31 && llround((double)divident * (1LL << (s + 1)) / divisor) < (1LL << nbits)) s++;
    *num = (int32_t)llround((double)divident * (1LL << s) / divisor);
    *shift = s;
    *toround = s ? 1 << (s - 1) : 0;
    return 0;
}

/* b = inverse of the row-major n x n matrix a (Gauss-Jordan with partial pivoting). */
EXPORT int32_t imr_inv_nxnmatrix(int32_t n, const double *a, double *b)
{
    double *m;
    if (n <= 0 || !(m = malloc(sizeof(double) * n * n))) return IMR_EARG;
    memcpy(m, a, sizeof(double) * n * n);
    for (int i = 0; i < n * n; i++) b[i] = i % (n + 1) == 0;
    for (int c = 0; c < n; c++) {
        int p = c;
        for (int r = c + 1; r < n; r++) if (fabs(m[r * n + c]) > fabs(m[p * n + c])) p = r;
        if (fabs(m[p * n + c]) < 1e-300) { free(m); return IMR_EARG; }
        for (int k = 0; k < n; k++) {
            double t = m[c * n + k]; m[c * n + k] = m[p * n + k]; m[p * n + k] = t;
            t = b[c * n + k]; b[c * n + k] = b[p * n + k]; b[p * n + k] = t;
        }
        double d = m[c * n + c];
        for (int k = 0; k < n; k++) m[c * n + k] /= d, b[c * n + k] /= d;
        for (int r = 0; r < n; r++)
            if (r != c && m[r * n + c] != 0) {
                double f = m[r * n + c];
                for (int k = 0; k < n; k++) m[r * n + k] -= f * m[c * n + k], b[r * n + k] -= f * b[c * n + k];
            }
    }
    free(m);
    return 0;
}

/* ---------------- rotation ---------------- */
/* In place on each plane; type 0 = 90 clockwise, 1 = 180, 2 = 270 (counter-clockwise),
 * 3 = left-right mirror, 4 = upside down. */
static int rot(int type, int w, int h, uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a)
{
    uint8_t *p[4] = {r, g, b, a}, *t;
    long n = (long)w * h;
    if (w <= 0 || h <= 0 || !(t = malloc(n))) return IMR_EARG;
    for (int c = 0; c < 4; c++) {
        memcpy(t, p[c], n);
        for (long y = 0; y < h; y++)
            for (long x = 0; x < w; x++) {
                uint8_t v = t[y * w + x];
                switch (type) {
                case 0: p[c][x * h + (h - 1 - y)] = v; break;
                case 1: p[c][(h - 1 - y) * w + (w - 1 - x)] = v; break;
                case 2: p[c][(w - 1 - x) * h + y] = v; break;
                case 3: p[c][y * w + (w - 1 - x)] = v; break;
                default: p[c][(h - 1 - y) * w + x] = v;
                }
            }
    }
    free(t);
    return 0;
}

#define ROTFN(name, t) EXPORT int32_t name(int32_t w, int32_t h, uint8_t *r, uint8_t *g, uint8_t *b, uint8_t *a) { return rot(t, w, h, r, g, b, a); }
ROTFN(imr_rotate90, 0)
ROTFN(imr_rotate180, 1)
ROTFN(imr_rotate270, 2)
ROTFN(imr_rotateh, 3)
ROTFN(imr_rotatev, 4)

static double mirror(double v, int n)
{
    double p = 2.0 * n;
    v = fmod(v + 0.5, p);
    if (v < 0) v += p;
    v = v < n ? v : p - v;
    return v - 0.5;
}

/* Arbitrary angle, positive = clockwise on screen, about the centres of input and output;
 * bilinear sampling. Outside the source: vcol 0 -> edge colour with A = 0; vcol 1 -> mirrored
 * source (reflection padding). */
EXPORT int32_t imr_rotatearbit(double deg, int32_t vcol, int32_t win, int32_t hin, P4IN, int32_t wout, int32_t hout, P4OUT)
{
    const uint8_t *in[4] = {r, g, b, a};
    uint8_t *out[4] = {ro, go, bo, ao};
    double c = cos(deg * M_PI / 180), s = sin(deg * M_PI / 180);
    if (win <= 0 || hin <= 0 || wout <= 0 || hout <= 0) return IMR_EARG;
    for (long yo = 0; yo < hout; yo++)
        for (long xo = 0; xo < wout; xo++) {
            double dx = xo - (wout - 1) / 2.0, dy = yo - (hout - 1) / 2.0;
            double xs = (win - 1) / 2.0 + dx * c + dy * s, ys = (hin - 1) / 2.0 - dx * s + dy * c;
            int outside = xs < -0.5 || ys < -0.5 || xs > win - 0.5 || ys > hin - 0.5;
            if (outside && vcol == 1) xs = mirror(xs, win), ys = mirror(ys, hin), outside = 0;
            xs = xs < 0 ? 0 : xs > win - 1 ? win - 1 : xs;
            ys = ys < 0 ? 0 : ys > hin - 1 ? hin - 1 : ys;
            int x0 = (int)xs, y0 = (int)ys, x1 = x0 + 1 < win ? x0 + 1 : x0, y1 = y0 + 1 < hin ? y0 + 1 : y0;
            double fx = xs - x0, fy = ys - y0;
            for (int k = 0; k < 4; k++) {
                const uint8_t *p = in[k];
                double v = (p[(long)y0 * win + x0] * (1 - fx) + p[(long)y0 * win + x1] * fx) * (1 - fy)
                         + (p[(long)y1 * win + x0] * (1 - fx) + p[(long)y1 * win + x1] * fx) * fy;
                out[k][yo * wout + xo] = k == 3 && outside ? 0 : imr_clamp(v);
            }
        }
    return 0;
}
