/*
 * Stand-in for the Windows print spooler (winspool.Drv), which this machine lacks. Built as
 * libwinspool.Drv.so next to BatchPlotDWG.exe, where Mono finds it for DllImport("winspool.Drv").
 * It has only the seven entry points clsPrint declares. A printer is a file: what a document
 * writes is appended to "<printer name>.spool" in the folder $BATCHPLOT_SPOOL (default
 * /tmp/acad-spool), the same file the AutoCAD stand-in's PlotToDevice writes for that device.
 * Strings are UTF-16, as the W entry points take them; every call returns a Win32 BOOL.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

typedef uint16_t WCHAR;

typedef struct {
    WCHAR *pDocName;
    WCHAR *pOutputFile;
    WCHAR *pDataType;
} DOCINFOW;

typedef struct {
    char path[4096];
    FILE *doc;
} Printer;

/* UTF-16 to UTF-8, with '/' (not allowed in a file name) as '_'. */
static size_t to_utf8(const WCHAR *s, char *out, size_t size)
{
    size_t n = 0;
    for (; *s && n + 4 < size; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c == '/')
            c = '_';
        if (c < 0x80) {
            out[n++] = (char)c;
        } else if (c < 0x800) {
            out[n++] = (char)(0xC0 | c >> 6);
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            out[n++] = (char)(0xE0 | c >> 12);
            out[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else {
            out[n++] = (char)(0xF0 | c >> 18);
            out[n++] = (char)(0x80 | (c >> 12 & 0x3F));
            out[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        }
    }
    out[n] = 0;
    return n;
}

int OpenPrinterW(const WCHAR *pPrinterName, Printer **phPrinter, int32_t pDefault)
{
    char name[1024];
    const char *folder = getenv("BATCHPLOT_SPOOL");
    Printer *p;

    (void)pDefault;
    if (!pPrinterName || !phPrinter || to_utf8(pPrinterName, name, sizeof name) == 0)
        return 0;
    if (!folder || !*folder)
        folder = "/tmp/acad-spool";
    mkdir(folder, 0777);
    p = calloc(1, sizeof *p);
    if (!p)
        return 0;
    snprintf(p->path, sizeof p->path, "%s/%s.spool", folder, name);
    *phPrinter = p;
    return 1;
}

int ClosePrinter(Printer *hPrinter)
{
    if (!hPrinter)
        return 0;
    if (hPrinter->doc)
        fclose(hPrinter->doc);
    free(hPrinter);
    return 1;
}

int StartDocPrinterW(Printer *hPrinter, uint32_t Level, DOCINFOW *pDocInfo)
{
    (void)pDocInfo;
    if (!hPrinter || hPrinter->doc || Level != 1)
        return 0;
    hPrinter->doc = fopen(hPrinter->path, "ab");
    return hPrinter->doc != NULL;
}

int StartPagePrinter(Printer *hPrinter)
{
    return hPrinter && hPrinter->doc;
}

int WritePrinter(Printer *hPrinter, const void *pBuf, uint32_t cbBuf, uint32_t *pcWritten)
{
    size_t n;

    if (!hPrinter || !hPrinter->doc)
        return 0;
    n = fwrite(pBuf, 1, cbBuf, hPrinter->doc);
    if (pcWritten)
        *pcWritten = (uint32_t)n;
    return n == cbBuf;
}

int EndPagePrinter(Printer *hPrinter)
{
    return hPrinter && hPrinter->doc;
}

int EndDocPrinter(Printer *hPrinter)
{
    int ok;

    if (!hPrinter || !hPrinter->doc)
        return 0;
    ok = fclose(hPrinter->doc) == 0;
    hPrinter->doc = NULL;
    return ok;
}
