/*
 * Stands in for the store-card library EnjoyCard.dll (ECConsume) that BrariRix.CYRIBEXPay calls.
 * Request: store 10, counter 10, operator 10, card type 20, bill number 20, then this sale's amount
 * and the bill's amount, 12 characters each, in yuan ("000000012.50"), a refund's with a leading
 * '-' ("-0000012.50"). The card on the reader keeps its balance in $TMPDIR/printstubs_enjoycard
 * (1000.00 at first): a sale takes the amount off, a refund puts it back. Reply buffer: "00",
 * return text 20 bytes, card number 20, balance 12 (right-aligned). Returns 0 when booked, 1 for
 * a request it cannot read, 2 when the balance is too low.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <fcntl.h>
#include <unistd.h>
#include <sys/file.h>
#include "pay_common.h"

#define ENJOYCARD_NUMBER "8860000000000001"

/* amount field in fen, -1 when it is not a number */
static long enjoycard_amount(const char *field)
{
    char text[13], *end;
    double value;

    memcpy(text, field, 12);
    text[12] = '\0';
    if (text[0] == ' ' || text[0] == '\0')
        return -1;
    value = strtod(text[0] == '-' ? text + 1 : text, &end);
    if (*end != '\0' && *end != ' ')
        return -1;
    return (long)(value * 100 + 0.5);
}

static void enjoycard_field(unsigned char *out, int pos, const char *text, int width)
{
    int n = (int)strlen(text);

    memset(out + pos, ' ', width);
    memcpy(out + pos, text, n < width ? n : width);
}

int ECConsume(const char *strin, unsigned char *str)
{
    const char *dir = getenv("TMPDIR");
    char path[512], text[32] = {0};
    long amount, balance = 100000;
    int refund, fd, result = 0;

    if (strin == NULL || str == NULL || strlen(strin) < 94)
        return 1;
    refund = strin[70] == '-';
    amount = enjoycard_amount(strin + 70);
    if (amount <= 0 || enjoycard_amount(strin + 82) < 0)
        return 1;
    snprintf(path, sizeof(path), "%s/printstubs_enjoycard", dir && *dir ? dir : "/tmp");
    fd = open(path, O_RDWR | O_CREAT, 0666);
    if (fd < 0)
        return 1;
    flock(fd, LOCK_EX);
    if (read(fd, text, sizeof(text) - 1) > 0)
        balance = atol(text);
    if (!refund && balance < amount) {
        result = 2;
    } else {
        balance += refund ? amount : -amount;
        snprintf(text, sizeof(text), "%ld", balance);
        lseek(fd, 0, SEEK_SET);
        if (ftruncate(fd, 0) != 0 || write(fd, text, strlen(text)) < 0)
            result = 1;
    }
    flock(fd, LOCK_UN);
    close(fd);
    if (result != 0)
        return result;
    enjoycard_field(str, 0, "00", 2);
    enjoycard_field(str, 2, refund ? "退货成功" : "消费成功", 20);
    enjoycard_field(str, 22, ENJOYCARD_NUMBER, 20);
    snprintf(text, sizeof(text), "%9ld.%02ld", balance / 100, balance % 100);
    enjoycard_field(str, 42, text, 12);
    return 0;
}
