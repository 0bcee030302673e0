/*
 * Stands in for the bank terminal library FTDaZhangGui.dll (FT_Init, FT_DealEx, FT_Refund) that
 * ABCPos in src/Pos/Print.cs calls. FT_DealEx takes the amount in fen (12 digits) and answers 0
 * with the order number (date and the terminal's next trace number), bank order, masked card,
 * merchant id, pay time and pay way, or 1 with the reason in sLastErrMsg. FT_Refund takes the
 * original order number and the amount and answers 0, or 1 with the reason. The caller's output
 * buffers are StringBuilders of 256 characters; each answer here is cut to 15 bytes.
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

static int abc_ready = 0;

static void abc_copy(char *out, const char *text)
{
    if (out != NULL)
        snprintf(out, 16, "%s", text);
}

static int abc_amount(const char *sAmount)
{
    char amount[16];

    if (sAmount == NULL)
        return 0;
    pay_take(amount, sAmount, 0, 12);
    return strlen(sAmount) == 12 && pay_digits(amount) && strcmp(amount, "000000000000") != 0;
}

int FT_Init(void)
{
    abc_ready = 1;
    return 0;
}

int FT_DealEx(int nOutTime, const char *sAmount, int bUseOutOrder, char *sOrderNum, char *sBankOrder,
              char *sCardNum, char *sMerchantID, char *sPayTime, char *sPayWay, char *sCouponAmout,
              char *sLastErrMsg)
{
    char trace[7], text[32], card[17];

    if (!abc_ready) {
        abc_copy(sLastErrMsg, "未初始化");
        return -1;
    }
    if (!abc_amount(sAmount)) {
        abc_copy(sLastErrMsg, "金额无效");
        return 1;
    }
    pay_next_trace(trace);
    pay_now(text, sizeof(text), "%Y%m%d");
    strcat(text, trace);
    abc_copy(sOrderNum, text);
    pay_now(text, sizeof(text), "%H%M%S");
    strcat(text, trace);
    abc_copy(sBankOrder, text);
    snprintf(card, sizeof(card), "6228****%.4s", trace + 2);
    abc_copy(sCardNum, card);
    abc_copy(sMerchantID, "103000000000001");
    pay_now(text, sizeof(text), "%Y%m%d%H%M%S");
    abc_copy(sPayTime, text);
    abc_copy(sPayWay, "01");
    abc_copy(sCouponAmout, "0");
    abc_copy(sLastErrMsg, "");
    return 0;
}

int FT_Refund(const char *sOrderNum, const char *sAmount, char *sLastErrMsg)
{
    char order[48];

    if (!abc_ready) {
        abc_copy(sLastErrMsg, "未初始化");
        return -1;
    }
    pay_take(order, sOrderNum ? sOrderNum : "", 0, 40);
    if (order[0] == '\0') {
        abc_copy(sLastErrMsg, "无原订单号");
        return 1;
    }
    if (!abc_amount(sAmount)) {
        abc_copy(sLastErrMsg, "金额无效");
        return 1;
    }
    abc_copy(sLastErrMsg, "");
    return 0;
}
