/*
 * Stands in for the bank terminal behind BankPosInterface.BankPos: BankPos.dll (BankPosTrans), a
 * terminal interface of this project's own naming. Request: trans type 2 (00 card sale, 01 WeChat
 * pay code, 02 Alipay pay code, 03 void, 04 refund), card type 2, store 8, operator 8, amount in
 * fen 12, original date 8, original reference 12, original voucher 6, pay code 20, random 3.
 * Reply: response code 2 ("00" approved), issuer code 4, card or masked pay code 20, voucher 6
 * (the terminal's next trace number), reference 12 (made at the call), date 8, amount 12,
 * message. A WeChat pay code starts with 10-15, an Alipay one with 25-30; a code of the other
 * wallet is declined. A request it cannot read gets response code "FF".
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

static void bankpos_reply(char *out, const char *code, const char *msg, const char *card,
                          const char *voucher, const char *reference, const char *amount)
{
    char date[16];

    out[0] = '\0';
    pay_now(date, sizeof(date), "%Y%m%d");
    pay_put(out, code, 2);
    pay_put(out, voucher[0] ? "0102" : "", 4);
    pay_put(out, card, 20);
    pay_put(out, voucher, 6);
    pay_put(out, reference, 12);
    pay_put(out, voucher[0] ? date : "", 8);
    pay_put(out, amount, 12);
    pay_put(out, msg, 40);
}

/* 1 when code is a pay code of the wallet asked for: WeChat 10-15..., Alipay 25-30... */
static int bankpos_wallet(const char *code, int alipay)
{
    int prefix;

    if (strlen(code) < 16 || !pay_digits(code))
        return 0;
    prefix = (code[0] - '0') * 10 + (code[1] - '0');
    return alipay ? (prefix >= 25 && prefix <= 30) : (prefix >= 10 && prefix <= 15);
}

int BankPosTrans(const char *input, char *output)
{
    char type[3], amount[13], date[9], reference[13], voucher[7], paycode[21];
    char trace[7], made[16], card[21] = "";

    if (input == NULL || output == NULL)
        return -1;
    pay_take(amount, input, 20, 12);
    if (strlen(input) < 78 || strlen(amount) != 12 || !pay_digits(amount)) {
        bankpos_reply(output, "FF", "报文格式错误", "", "", "", "");
        return 0;
    }
    pay_take(type, input, 0, 2);
    pay_take(date, input, 32, 8);
    pay_take(reference, input, 40, 12);
    pay_take(voucher, input, 52, 6);
    pay_take(paycode, input, 58, 20);
    if (strcmp(type, "00") && strcmp(type, "01") && strcmp(type, "02") && strcmp(type, "03") && strcmp(type, "04"))
        bankpos_reply(output, "12", "交易类型不支持", "", "", "", amount);
    else if (strcmp(amount, "000000000000") == 0)
        bankpos_reply(output, "13", "金额无效", "", "", "", amount);
    else if ((!strcmp(type, "01") || !strcmp(type, "02")) && paycode[0] == '\0')
        bankpos_reply(output, "14", "付款码为空", "", "", "", amount);
    else if (!strcmp(type, "01") && !bankpos_wallet(paycode, 0))
        bankpos_reply(output, "55", "非微信付款码", "", "", "", amount);
    else if (!strcmp(type, "02") && !bankpos_wallet(paycode, 1))
        bankpos_reply(output, "55", "非支付宝付款码", "", "", "", amount);
    else if (!strcmp(type, "03") && (strlen(voucher) != 6 || !pay_digits(voucher)))
        bankpos_reply(output, "25", "原交易凭证号错误", "", "", "", amount);
    else if (!strcmp(type, "04") && (reference[0] == '\0' || strlen(date) != 8 || !pay_digits(date)))
        bankpos_reply(output, "25", "原交易信息不全", "", "", "", amount);
    else {
        pay_next_trace(trace);
        if (!strcmp(type, "01") || !strcmp(type, "02"))
            snprintf(card, sizeof(card), "%.4s********%s", paycode, paycode + strlen(paycode) - 4);
        else
            pay_card(card, trace);
        pay_now(made, sizeof(made), "%H%M%S");
        strcat(made, trace);
        bankpos_reply(output, "00", "交易成功", card, trace, made, amount);
    }
    return 0;
}
