/*
 * Stands in for the bank terminal library BlueComClient.dll (BankTrans) that COMMPos in
 * src/Pos/Print.cs calls. The request is the JSON of COMMPayIn (transId 01 sale, 02 refund;
 * amount in fen, 12 digits; oldTrace/oldRefNo the original transaction); the reply is the JSON of
 * COMMPayOut: resultCode "00" with the terminal's next trace number, a reference made at the
 * call, the amount and transaction of the request carried back, or another resultCode with the
 * reason. A request it cannot read gets resultCode "FF".
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

static void comm_fail(char *out, const char *code, const char *reason)
{
    sprintf(out, "{\"resultCode\":\"%s\",\"reason\":\"%s\"}", code, reason);
}

int BankTrans(const char *input, char *output)
{
    char transId[8], amount[16], oldTrace[48], oldRefNo[48], bankId[8], trace[7], now[16], ref[16], card[17];

    if (input == NULL || output == NULL)
        return -1;
    pay_json(transId, sizeof(transId), input, "transId");
    pay_json(amount, sizeof(amount), input, "amount");
    pay_json(oldTrace, sizeof(oldTrace), input, "oldTrace");
    pay_json(oldRefNo, sizeof(oldRefNo), input, "oldRefNo");
    pay_json(bankId, sizeof(bankId), input, "bankId");
    if (input[0] != '{' || strlen(amount) != 12 || !pay_digits(amount)) {
        comm_fail(output, "FF", "报文格式错误");
        return 0;
    }
    if (strcmp(transId, "01") != 0 && strcmp(transId, "02") != 0) {
        comm_fail(output, "12", "交易类型不支持");
        return 0;
    }
    if (strcmp(amount, "000000000000") == 0) {
        comm_fail(output, "13", "金额无效");
        return 0;
    }
    if (strcmp(transId, "02") == 0 && oldTrace[0] == '\0' && oldRefNo[0] == '\0') {
        comm_fail(output, "25", "原交易信息不全");
        return 0;
    }
    pay_next_trace(trace);
    pay_now(now, sizeof(now), "%H%M%S");
    snprintf(ref, sizeof(ref), "%s%s", now, trace);
    pay_card(card, trace);
    sprintf(output,
            "{\"resultCode\":\"00\",\"reason\":\"%s\",\"terNo\":\"BC000001\",\"merNo\":\"301000000000001\","
            "\"amount\":\"%s\",\"cardNo\":\"%s\",\"cardIssue\":\"0301\",\"trace\":\"%s\",\"refNo\":\"%s\","
            "\"batch\":\"000001\"}",
            strcmp(transId, "01") == 0 ? "消费成功" : "退货成功", amount, card, trace, ref);
    return 0;
}
