/*
 * Helpers of the payment terminal stand-ins (see pay_common.h). Not a stand-in of its own.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <fcntl.h>
#include <unistd.h>
#include <sys/file.h>
#include "pay_common.h"

void pay_next_trace(char *out)
{
    const char *dir = getenv("TMPDIR");
    char path[512], text[16] = {0};
    long trace = 0;
    int fd;

    snprintf(path, sizeof(path), "%s/printstubs_pay_trace", dir && *dir ? dir : "/tmp");
    fd = open(path, O_RDWR | O_CREAT, 0666);
    if (fd >= 0) {
        flock(fd, LOCK_EX);
        if (read(fd, text, sizeof(text) - 1) > 0)
            trace = atol(text);
        trace = trace % 999999 + 1;
        snprintf(text, sizeof(text), "%06ld", trace);
        lseek(fd, 0, SEEK_SET);
        if (ftruncate(fd, 0) == 0 && write(fd, text, 6) == 6)
            fsync(fd);
        flock(fd, LOCK_UN);
        close(fd);
    } else {
        trace = (long)(time(NULL) % 999999) + 1;
    }
    snprintf(out, 7, "%06d", (int)(trace % 1000000));
}

void pay_now(char *out, int size, const char *format)
{
    time_t now = time(NULL);
    struct tm local;

    localtime_r(&now, &local);
    strftime(out, size, format, &local);
}

void pay_card(char *out, const char *trace)
{
    snprintf(out, 17, "622200******%.4s", trace + 2);
}

void pay_put(char *dst, const char *value, int width)
{
    char *end = dst + strlen(dst);
    const unsigned char *p = (const unsigned char *)(value ? value : "");
    int used = 0;

    while (*p) {
        int bytes = *p < 0x80 ? 1 : (*p >= 0xF0 ? 4 : (*p >= 0xE0 ? 3 : 2));
        int columns = *p < 0x80 ? 1 : 2;
        if (used + columns > width)
            break;
        memcpy(end, p, bytes);
        end += bytes;
        p += bytes;
        used += columns;
    }
    while (used++ < width)
        *end++ = ' ';
    *end = '\0';
}

void pay_take(char *out, const char *src, int pos, int len)
{
    int n = (int)strlen(src), start, stop;

    out[0] = '\0';
    if (pos >= n)
        return;
    if (pos + len > n)
        len = n - pos;
    start = pos;
    stop = pos + len;
    while (start < stop && src[start] == ' ')
        start++;
    while (stop > start && src[stop - 1] == ' ')
        stop--;
    memcpy(out, src + start, stop - start);
    out[stop - start] = '\0';
}

int pay_digits(const char *text)
{
    if (text == NULL || *text == '\0')
        return 0;
    for (; *text; text++)
        if (*text < '0' || *text > '9')
            return 0;
    return 1;
}

void pay_json(char *out, int size, const char *json, const char *key)
{
    char pattern[64];
    const char *p;
    int n = 0;

    out[0] = '\0';
    if (json == NULL)
        return;
    snprintf(pattern, sizeof(pattern), "\"%s\":", key);
    p = strstr(json, pattern);
    if (p == NULL)
        return;
    p += strlen(pattern);
    while (*p == ' ')
        p++;
    if (*p != '"')
        return;
    for (p++; *p && *p != '"' && n < size - 1; p++)
        out[n++] = *p;
    out[n] = '\0';
}
