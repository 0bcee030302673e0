/*
 * Stands in for the bank terminal library landi_lasterst\posinf.dll (bankall) that PingAnPos in
 * src/Pos/Print.cs calls. Request: " ", store 8, operator 8, trans type 2 (00 sale, 01 void,
 * 02 refund), amount in fen 12, [original date 8], original reference 12, original voucher 6,
 * random 3. Reply (fits the caller's 187-character buffer): response code 2 ("00" approved),
 * issuer code 4, card 20, voucher 6 (the terminal's next trace number), amount 12, message 40,
 * blanks 20, date 8, time 6, blanks 5, reference 12 (made at the call), terminal id 8.
 * A request it cannot read gets response code "FF".
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

static void pingan_reply(char *out, const char *code, const char *msg, const char *amount,
                         const char *voucher, const char *reference)
{
    char now[16], card[17] = "";

    out[0] = '\0';
    pay_put(out, code, 2);
    pay_put(out, voucher[0] ? "0410" : "", 4);
    if (voucher[0]) pay_card(card, voucher);
    pay_put(out, card, 20);
    pay_put(out, voucher, 6);
    pay_put(out, amount, 12);
    pay_put(out, msg, 40);
    pay_put(out, "", 20);
    pay_now(now, sizeof(now), "%Y%m%d"); pay_put(out, now, 8);
    pay_now(now, sizeof(now), "%H%M%S"); pay_put(out, now, 6);
    pay_put(out, "", 5);
    pay_put(out, reference, 12);
    pay_put(out, "PA000001", 8);
}

int bankall(const char *input, char *output)
{
    char type[3], amount[13], date[9] = "", reference[13] = "", voucher[7] = "", trace[7], made[16];
    const char *rest;

    if (input == NULL || output == NULL)
        return -1;
    pay_take(amount, input, 19, 12);
    if (strlen(input) < 31 + 21 || input[0] != ' ' || strlen(amount) != 12 || !pay_digits(amount)) {
        pingan_reply(output, "FF", "报文格式错误", "", "", "");
        return 0;
    }
    pay_take(type, input, 17, 2);
    rest = input + 31;
    if (strlen(rest) >= 29) {
        pay_take(date, rest, 0, 8);
        rest += 8;
    }
    pay_take(reference, rest, 0, 12);
    pay_take(voucher, rest, 12, 6);
    if (strcmp(type, "00") != 0 && strcmp(type, "01") != 0 && strcmp(type, "02") != 0)
        pingan_reply(output, "12", "交易类型不支持", amount, "", "");
    else if (strcmp(amount, "000000000000") == 0)
        pingan_reply(output, "13", "金额无效", amount, "", "");
    else if (strcmp(type, "01") == 0 && (strlen(voucher) != 6 || !pay_digits(voucher)))
        pingan_reply(output, "25", "原交易凭证号错误", amount, "", "");
    else if (strcmp(type, "02") == 0 && (reference[0] == '\0' || strlen(date) != 8 || !pay_digits(date)))
        pingan_reply(output, "25", "原交易信息不全", amount, "", "");
    else {
        pay_next_trace(trace);
        pay_now(made, sizeof(made), "%H%M%S");
        strcat(made, trace);
        pingan_reply(output, "00", "交易成功", amount, trace, made);
    }
    return 0;
}
