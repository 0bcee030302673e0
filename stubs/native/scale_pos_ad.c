/*
 * Stand-in for pos_ad_dll.dll, the native library of the point-of-sale scales with a built-in receipt
 * printer and cash drawer (imported as C:\iSmartSystem\pos_ad_dll.dll by FreshWay, digital\pos_ad_dll.dll
 * by Digital, aclas\, zonerich\ and hisence\pos_ad_dll.dll by Aclas, Zonerich and Hisence; print.dll.config
 * maps all of them to libprintstubs.so). Only the exports those classes call are here.
 *
 * The scale:   SCALE_WEIGHT_FILE names a text file holding the gross load in kg (e.g. "1.250"); every read
 *              takes it from there. Zero and tare are kept like in the scale's memory, in SCALE_STATE_FILE
 *              (default: the weight file's name + ".state"), so they hold across processes.
 *              A read fills the buffer as the callers decode it: byte 0 status bits (1 stable, 2 zero point,
 *              4 tare), bytes 1-7 the net weight and bytes 9-15 the tare, as "%7.3f" kg text, and returns
 *              0xF0; -1 under load (gross below zero), -2 over capacity (15 kg), -3 no weight readable.
 * The printer and drawer: every printer call and drawer opening is appended as one line to the file named by
 *              SCALE_PRINT_FILE (stderr when unset): OPEN, TEXT <size> <text>, BITMAP <w>x<h> <path>,
 *              BEGIN <code>, CUT, CLOSE, DRAWER.
 * Weights are kept in whole grams, so no locale-dependent number formatting is involved.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define SCALE_CAPACITY_G 15000L

/* Loaded from the state file before each use: a scale without a state file has no zero offset and no tare. */
static long scale_zero_g = 0;
static long scale_tare_g = 0;

/* Parses "[-]kg[.fraction]" (spaces around allowed) into grams; returns 0 on success. */
static int scale_parse_grams(const char *s, long *grams)
{
    long kg = 0, frac = 0, scale = 1000;
    int neg = 0, digits = 0;
    if (s == NULL)
        return -1;
    while (*s == ' ' || *s == '\t')
        s++;
    if (*s == '-' || *s == '+')
        neg = (*s++ == '-');
    while (*s >= '0' && *s <= '9') {
        kg = kg * 10 + (*s++ - '0');
        digits++;
    }
    if (*s == '.') {
        s++;
        while (*s >= '0' && *s <= '9') {
            if (scale > 1) {
                scale /= 10;
                frac += (*s - '0') * scale;
            }
            s++;
            digits++;
        }
    }
    while (*s == ' ' || *s == '\t' || *s == '\r' || *s == '\n')
        s++;
    if (digits == 0 || *s != '\0')
        return -1;
    *grams = (kg * 1000 + frac) * (neg ? -1 : 1);
    return 0;
}

/* Writes grams as 7 characters of "%7.3f" kg text (no terminator). */
static void scale_format_kg(long grams, unsigned char *out)
{
    char tmp[32], padded[40];
    long a = grams < 0 ? -grams : grams;
    snprintf(tmp, sizeof tmp, "%s%ld.%03ld", grams < 0 ? "-" : "", a / 1000, a % 1000);
    snprintf(padded, sizeof padded, "%7s", tmp);
    memcpy(out, padded, 7);
}

static const char *scale_state_path(char *buf, size_t size)
{
    const char *p = getenv("SCALE_STATE_FILE");
    const char *w = getenv("SCALE_WEIGHT_FILE");
    if (p != NULL && *p)
        return p;
    if (w == NULL || !*w)
        return NULL;
    snprintf(buf, size, "%s.state", w);
    return buf;
}

static void scale_load_state(void)
{
    char buf[4096];
    const char *path = scale_state_path(buf, sizeof buf);
    FILE *f;
    scale_zero_g = 0;
    scale_tare_g = 0;
    if (path == NULL || (f = fopen(path, "r")) == NULL)
        return;
    if (fscanf(f, "%ld %ld", &scale_zero_g, &scale_tare_g) != 2) {
        scale_zero_g = 0;
        scale_tare_g = 0;
    }
    fclose(f);
}

static void scale_save_state(void)
{
    char buf[4096];
    const char *path = scale_state_path(buf, sizeof buf);
    FILE *f;
    if (path == NULL || (f = fopen(path, "w")) == NULL)
        return;
    fprintf(f, "%ld %ld\n", scale_zero_g, scale_tare_g);
    fclose(f);
}

/* Reads the gross load from SCALE_WEIGHT_FILE; returns 0 on success. */
static int scale_read_gross(long *grams)
{
    char text[64];
    const char *path = getenv("SCALE_WEIGHT_FILE");
    FILE *f;
    size_t n;
    if (path == NULL || (f = fopen(path, "r")) == NULL)
        return -1;
    n = fread(text, 1, sizeof text - 1, f);
    fclose(f);
    text[n] = '\0';
    return scale_parse_grams(text, grams);
}

static void scale_log(const char *line)
{
    const char *path = getenv("SCALE_PRINT_FILE");
    FILE *f = (path != NULL && *path) ? fopen(path, "a") : NULL;
    FILE *out = f != NULL ? f : stderr;
    fprintf(out, "%s\n", line);
    if (f != NULL)
        fclose(f);
}

/* ---- scale ---- */

int read_standard(unsigned char *buf)
{
    long gross, net;
    scale_load_state();
    if (scale_read_gross(&gross) != 0)
        return -3;
    if (gross - scale_zero_g < 0)
        return -1;
    if (gross - scale_zero_g > SCALE_CAPACITY_G)
        return -2;
    net = gross - scale_zero_g - scale_tare_g;
    buf[0] = 1;
    if (gross == scale_zero_g)
        buf[0] |= 2;
    if (scale_tare_g != 0)
        buf[0] |= 4;
    scale_format_kg(net, buf + 1);
    buf[8] = ',';
    scale_format_kg(scale_tare_g, buf + 9);
    buf[16] = '\0';
    return 0xF0;
}

int read_standard_stdcall(unsigned char *buf)
{
    return read_standard(buf);
}

/* Takes the present load as the new zero; a zeroed scale has no tare. */
int send_zero(void)
{
    long gross;
    scale_load_state();
    if (scale_read_gross(&gross) != 0)
        return -1;
    scale_zero_g = gross;
    scale_tare_g = 0;
    scale_save_state();
    return 0;
}

/* Tare key: the load now on the scale becomes the tare; with nothing on it the tare is cleared. */
static int scale_touch_tare(void)
{
    long gross;
    scale_load_state();
    if (scale_read_gross(&gross) != 0)
        return -1;
    scale_tare_g = gross - scale_zero_g > 0 ? gross - scale_zero_g : 0;
    scale_save_state();
    return 0;
}

static int scale_preset_tare(const char *str)
{
    long grams;
    if (scale_parse_grams(str, &grams) != 0 || grams < 0 || grams > SCALE_CAPACITY_G)
        return -1;
    scale_load_state();
    scale_tare_g = grams;
    scale_save_state();
    return 0;
}

/* Empty text: tare the present load; otherwise the text is a preset tare in kg. */
int send_tare(const char *str)
{
    if (str == NULL || *str == '\0')
        return scale_touch_tare();
    return scale_preset_tare(str);
}

int send_pre_tare(const char *str)
{
    return scale_preset_tare(str);
}

/* The argument is the tare the caller last read; the key press does not depend on it. */
int set_tare_bykey(const char *str)
{
    (void)str;
    return scale_touch_tare();
}

int clear_tare(const char *str)
{
    (void)str;
    scale_load_state();
    scale_tare_g = 0;
    scale_save_state();
    return 0;
}

/* ---- printer and drawer ---- */

int OpenPrinter(void)
{
    scale_log("OPEN");
    return 0;
}

int ClosePrinterEx(void)
{
    scale_log("CLOSE");
    return 0;
}

int PrintText(const char *str, int size)
{
    char line[4096];
    size_t n;
    snprintf(line, sizeof line, "TEXT %d %s", size, str != NULL ? str : "");
    n = strlen(line);
    while (n > 0 && (line[n - 1] == '\r' || line[n - 1] == '\n'))
        line[--n] = '\0';
    scale_log(line);
    return 0;
}

int BeginPrint(int code)
{
    char line[32];
    snprintf(line, sizeof line, "BEGIN %d", code);
    scale_log(line);
    return 0;
}

int CutPaper(void)
{
    scale_log("CUT");
    return 0;
}

int OpenCashDrawerEx(void)
{
    scale_log("DRAWER");
    return 0;
}

/* Checks that the file is a BMP and logs its size; returns -1 when it cannot be read. */
int PrintBitmap(const char *path)
{
    unsigned char h[26];
    FILE *f = path != NULL ? fopen(path, "rb") : NULL;
    char line[4200];
    long w, ht;
    if (f == NULL || fread(h, 1, sizeof h, f) != sizeof h || h[0] != 'B' || h[1] != 'M') {
        if (f != NULL)
            fclose(f);
        snprintf(line, sizeof line, "BITMAP ERROR %s", path != NULL ? path : "");
        scale_log(line);
        return -1;
    }
    fclose(f);
    w = (long)(int)(h[18] | h[19] << 8 | h[20] << 16 | (unsigned)h[21] << 24);
    ht = (long)(int)(h[22] | h[23] << 8 | h[24] << 16 | (unsigned)h[25] << 24);
    snprintf(line, sizeof line, "BITMAP %ldx%ld %s", w, ht < 0 ? -ht : ht, path);
    scale_log(line);
    return 0;
}

int PrintBitmapFile(const char *path, int angle)
{
    (void)angle;
    return PrintBitmap(path);
}
