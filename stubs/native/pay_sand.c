/*
 * Stands in for the card terminal library LibSand.dll (card_trans) that SandPos.cs calls.
 * Request (upData): "A0", trans type 2 (00 sale, 01 void, 02 refund), pay type 2, store 6,
 * operator 6, amount in fen 12, POS trace 6, then for a void the original voucher 6, for a refund
 * [voucher 6] reference 12 and date. Reply (downData): "A1", trans and pay type echoed, response
 * code 2 ("00" approved), message 40, store 6, operator 6, amount 12, card 20, date 8, time 6,
 * blanks to column 190, reference 12 (made at the call), batch 6, POS trace 6, voucher 6 (the
 * terminal's next trace number). A request it cannot read gets response code "FF".
 * Returns 0 (the call was handled) or -1 without buffers.
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

static void sand_reply(char *out, const char *req, const char *code, const char *msg,
                       const char *amount, const char *reference, const char *voucher)
{
    char field[64], now[16], card[17] = "";

    out[0] = '\0';
    pay_put(out, "A1", 2);
    pay_take(field, req, 2, 2); pay_put(out, field, 2);
    pay_take(field, req, 4, 2); pay_put(out, field, 2);
    pay_put(out, code, 2);
    pay_put(out, msg, 40);
    pay_take(field, req, 6, 6); pay_put(out, field, 6);
    pay_take(field, req, 12, 6); pay_put(out, field, 6);
    pay_put(out, amount, 12);
    if (voucher[0]) pay_card(card, voucher);
    pay_put(out, card, 20);
    pay_now(now, sizeof(now), "%Y%m%d"); pay_put(out, voucher[0] ? now : "", 8);
    pay_now(now, sizeof(now), "%H%M%S"); pay_put(out, voucher[0] ? now : "", 6);
    pay_put(out, "", 84);
    pay_put(out, reference, 12);
    pay_put(out, "000001", 6);
    pay_take(field, req, 30, 6); pay_put(out, field, 6);
    pay_put(out, voucher, 6);
}

int card_trans(int com, const char *upData, char *downData)
{
    char type[3], amount[13], rest[64] = "", voucher[7], reference[16], time6[8];
    size_t n;

    if (upData == NULL || downData == NULL)
        return -1;
    n = strlen(upData);
    pay_take(amount, upData, 18, 12);
    if (n < 36 || strncmp(upData, "A0", 2) != 0 || com < 1 || !pay_digits(amount) || strlen(amount) != 12) {
        sand_reply(downData, upData, "FF", "报文格式错误", "", "", "");
        return 0;
    }
    pay_take(type, upData, 2, 2);
    pay_take(rest, upData, 36, 40);
    if (strcmp(type, "00") != 0 && strcmp(type, "01") != 0 && strcmp(type, "02") != 0) {
        sand_reply(downData, upData, "12", "交易类型不支持", amount, "", "");
        return 0;
    }
    if (strcmp(amount, "000000000000") == 0) {
        sand_reply(downData, upData, "13", "金额无效", amount, "", "");
        return 0;
    }
    pay_take(voucher, rest, 0, 6);
    if (strcmp(type, "01") == 0 && (strlen(voucher) != 6 || !pay_digits(voucher))) {
        sand_reply(downData, upData, "25", "原交易凭证号错误", amount, "", "");
        return 0;
    }
    if (strcmp(type, "02") == 0 && strlen(rest) < 12 + 4) {
        sand_reply(downData, upData, "25", "原交易信息不全", amount, "", "");
        return 0;
    }
    pay_next_trace(voucher);
    pay_now(time6, sizeof(time6), "%H%M%S");
    snprintf(reference, sizeof(reference), "%s%s", time6, voucher);
    sand_reply(downData, upData, "00", "交易成功", amount, reference, voucher);
    return 0;
}
