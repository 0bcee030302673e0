/*
 * Stands in for TSCLIB.dll, the TSC label printer library that TSCPriceTagPrinter.cs calls
 * (openport, setup, clearbuffer, windowsfont, barcode, sendcommand, printlabel, closeport).
 * Each call is turned into the TSPL command text the printer would be sent; windowsfont, which the
 * real library renders to a bitmap, is written as a WINDOWSFONT line with its arguments. The text
 * gathered between openport and closeport goes, at closeport, to the file that the environment
 * variable TSCLIB_OUTPUT names (appended), or else to the CUPS queue named in openport as a raw
 * job (lp -d NAME -o raw). Every function returns 1 on success and 0 on failure, as the library does.
 */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static char port_name[256];
static char *buffer;
static size_t buffer_len;
static size_t buffer_cap;
static int is_open;

static int append(const char *fmt, ...)
{
    va_list ap;
    int n;

    if (!is_open)
        return 0;
    for (;;) {
        size_t room = buffer_cap - buffer_len;
        va_start(ap, fmt);
        n = vsnprintf(buffer ? buffer + buffer_len : NULL, buffer ? room : 0, fmt, ap);
        va_end(ap);
        if (n < 0)
            return 0;
        if (buffer && (size_t)n < room) {
            buffer_len += (size_t)n;
            return 1;
        }
        buffer_cap = buffer_cap * 2 + (size_t)n + 256;
        buffer = realloc(buffer, buffer_cap);
        if (buffer == NULL)
            return 0;
    }
}

int openport(const char *printername)
{
    snprintf(port_name, sizeof port_name, "%s", printername ? printername : "");
    buffer_len = 0;
    is_open = 1;
    return 1;
}

int setup(const char *width, const char *height, const char *speed, const char *density,
          const char *sensor, const char *vertical, const char *offset)
{
    int ok = append("SIZE %s mm, %s mm\r\n", width, height)
          && append("SPEED %s\r\n", speed)
          && append("DENSITY %s\r\n", density);
    if (ok && strcmp(sensor, "0") == 0)
        ok = append("GAP %s mm, %s mm\r\n", vertical, offset);
    else if (ok)
        ok = append("BLINE %s mm, %s mm\r\n", vertical, offset);
    return ok;
}

int clearbuffer(void)
{
    return append("CLS\r\n");
}

int windowsfont(int x, int y, int fontheight, int rotation, int fontstyle, int fontunderline,
                const char *szFaceName, const char *content)
{
    return append("WINDOWSFONT %d,%d,%d,%d,%d,%d,\"%s\",\"%s\"\r\n", x, y, fontheight, rotation,
                  fontstyle, fontunderline, szFaceName, content);
}

int barcode(const char *x, const char *y, const char *type, const char *height, const char *readable,
            const char *rotation, const char *narrow, const char *wide, const char *code)
{
    return append("BARCODE %s,%s,\"%s\",%s,%s,%s,%s,%s,\"%s\"\r\n", x, y, type, height, readable,
                  rotation, narrow, wide, code);
}

int sendcommand(const char *printercommand)
{
    size_t n = strlen(printercommand);
    if (n > 0 && printercommand[n - 1] == '\n')
        return append("%s", printercommand);
    return append("%s\r\n", printercommand);
}

int printlabel(const char *set, const char *copy)
{
    return append("PRINT %s,%s\r\n", set, copy);
}

int closeport(void)
{
    const char *out = getenv("TSCLIB_OUTPUT");
    FILE *f;
    int ok;

    if (!is_open)
        return 0;
    is_open = 0;
    if (out != NULL && *out != '\0') {
        f = fopen(out, "ab");
        if (f == NULL)
            return 0;
        ok = fwrite(buffer, 1, buffer_len, f) == buffer_len;
        return fclose(f) == 0 && ok;
    } else {
        char cmd[400];
        snprintf(cmd, sizeof cmd, "lp -s -d '%s' -o raw", port_name);
        f = popen(cmd, "w");
        if (f == NULL)
            return 0;
        ok = fwrite(buffer, 1, buffer_len, f) == buffer_len;
        return pclose(f) == 0 && ok;
    }
}
