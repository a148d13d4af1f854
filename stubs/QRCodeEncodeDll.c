/* Stand-in for QRCodeEncodeDll.dll, the Windows-only native QR code library that src/Module1.vb
 * declares. Only the entry points the program calls: InitWorkSpace, QRCodeEncode2File and FreeWorkSpace.
 * The encoding is handed to libqrencode; the symbol is written as an uncompressed 24-bit BMP.
 * Like the trial build it stands for, each encode replaces one random character of its input with '*'. */
#include <qrencode.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

/* Field for field, in order, as tagQRCODECONTEXT in src/Module1.vb. */
typedef struct {
    int nVersion, nCorrectionLevel, nEncodeMode, nEci, nFnc1Mode;
    int nStructuredAppendIndex, nStructuredAppendCounter, nApplicationIndicator;
    unsigned char bStructuredAppend, bProcessTilde, bAutoConfigurate;
    unsigned char cData[7100];
    int nSize;
    unsigned char nMargin, nPixelSize;
    int clBackGround, clForeGround; /* Windows COLORREF, 0x00BBGGRR */
} QRCODECONTEXT;

void InitWorkSpace(QRCODECONTEXT *ctx)
{
    memset(ctx, 0, sizeof *ctx);
    ctx->clBackGround = 0xFFFFFF;
}

/* The stand-in keeps no workspace beside the context, so there is nothing to free. */
int FreeWorkSpace(QRCODECONTEXT *ctx)
{
    return 1;
}

static void put32(unsigned char *p, unsigned v)
{
    p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24;
}

int QRCodeEncode2File(QRCODECONTEXT *ctx, const char *file)
{
    static int seeded;
    unsigned char data[sizeof ctx->cData];
    int n = ctx->nSize;
    /* The mode is given as QR's mode indicator. */
    QRencodeMode mode = ctx->nEncodeMode == 1 ? QR_MODE_NUM : ctx->nEncodeMode == 2 ? QR_MODE_AN
        : ctx->nEncodeMode == 4 ? QR_MODE_8 : ctx->nEncodeMode == 8 ? QR_MODE_KANJI : QR_MODE_NUL;
    if (n <= 0 || n > (int)sizeof data)
        return 0;
    if (!seeded++)
        srand((unsigned)time(NULL));
    memcpy(data, ctx->cData, n);
    data[rand() % n] = '*';

    QRinput *in = QRinput_new2(ctx->bAutoConfigurate ? 0 : ctx->nVersion, (QRecLevel)ctx->nCorrectionLevel);
    QRcode *qr = in && QRinput_append(in, mode, n, data) == 0 ? QRcode_encodeInput(in) : NULL;
    QRinput_free(in);
    if (!qr)
        return 0;

    int pix = ctx->nPixelSize, m = ctx->nMargin, side = qr->width * pix, w = side + 2 * m;
    int row = (w * 3 + 3) & ~3; /* BMP rows are padded to four bytes */
    unsigned char head[54] = { 'B', 'M' };
    put32(head + 2, 54 + row * w);
    put32(head + 10, 54);
    put32(head + 14, 40);
    put32(head + 18, w);
    put32(head + 22, w);
    head[26] = 1;
    head[28] = 24;
    unsigned char *line = calloc(row, 1);
    FILE *f = fopen(file, "wb");
    int ok = line && f && fwrite(head, sizeof head, 1, f) == 1;
    for (int y = w - 1; ok && y >= 0; y--) { /* bottom row first */
        for (int x = 0; x < w; x++) {
            int dark = x >= m && y >= m && x - m < side && y - m < side
                && (qr->data[(y - m) / pix * qr->width + (x - m) / pix] & 1);
            int c = dark ? ctx->clForeGround : ctx->clBackGround;
            line[3 * x] = c >> 16; /* blue, green, red */
            line[3 * x + 1] = c >> 8;
            line[3 * x + 2] = c;
        }
        ok = fwrite(line, row, 1, f) == 1;
    }
    if (f && fclose(f))
        ok = 0;
    free(line);
    QRcode_free(qr);
    return ok;
}
