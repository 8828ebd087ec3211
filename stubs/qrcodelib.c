/* Stand-in for QRCodeLib.dll and Kernel32's GetCurrentDirectoryA, the Windows DLLs that
   003_QRCode calls through DllImport. QRCode.exe.config maps both names to this library
   (libqrcodelib.so) with Mono's <dllmap>. The QR code itself comes from Debian's libqrencode;
   this file only writes it out as a 24-bit BMP. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>
#include <qrencode.h>

static void put32(FILE *f, unsigned v) { unsigned char b[4] = { v, v >> 8, v >> 16, v >> 24 }; fwrite(b, 1, 4, f); }
static void put16(FILE *f, unsigned v) { unsigned char b[2] = { v, v >> 8 }; fwrite(b, 1, 2, f); }

/* Colours come as OLE colours (0x00BBGGRR); margin is in pixels, module width in pixels. */
static void write_bmp(const char *text, int level, int back, int bar, int margin, int module, const char *file)
{
    QRcode *qr = QRcode_encodeString(text, 0, (QRecLevel)level, QR_MODE_8, 1);
    if (!qr) return;
    int side = qr->width * module + 2 * margin;
    int row = (side * 3 + 3) & ~3;
    FILE *f = fopen(file, "wb");
    if (f) {
        fwrite("BM", 1, 2, f); put32(f, 54 + row * side); put32(f, 0); put32(f, 54);
        put32(f, 40); put32(f, side); put32(f, side); put16(f, 1); put16(f, 24);
        put32(f, 0); put32(f, row * side); put32(f, 2835); put32(f, 2835); put32(f, 0); put32(f, 0);
        unsigned char line[row];
        for (int y = side - 1; y >= 0; y--) {          /* BMP rows go bottom-up */
            memset(line, 0, row);
            for (int x = 0; x < side; x++) {
                int mx = (x - margin) / module, my = (y - margin) / module;
                int dark = x >= margin && y >= margin && mx < qr->width && my < qr->width
                           && (qr->data[my * qr->width + mx] & 1);
                int c = dark ? bar : back;
                line[x * 3] = c >> 16; line[x * 3 + 1] = c >> 8; line[x * 3 + 2] = c; /* B, G, R */
            }
            fwrite(line, 1, row, f);
        }
        fclose(f);
    }
    QRcode_free(qr);
}

void FastQRCode(char *texto, char *fileName)
{
    write_bmp(texto, QR_ECLEVEL_M, 0xFFFFFF, 0x000000, 16, 4, fileName);
}

void FullQRCode(int autoConfigurate, int autoFit, int backColor, int barColor, char *texto, int correctionLevel,
                int encoding, short marginPixels, short moduleWidth, short height, short width, char *fileName)
{
    write_bmp(texto, correctionLevel, backColor, barColor, marginPixels, moduleWidth, fileName);
}

int GetCurrentDirectoryA(int length, char *buffer)
{
    if (!getcwd(buffer, length)) return 0;
    return (int)strlen(buffer);
}
