/*
 * Stands in for the bank terminal behind OBDEVANPosInterface.OBDEVANPos: MisPos.dll, a terminal
 * interface of this project's own naming, taking and filling the records of src/CSICBCDome
 * (same byte layout, one-byte characters, no padding).
 * MisPosTrans(INPUT_STRUCT, OUTPUT_STRUCT): TransType 00 sale (a QR sale when QRCardNO holds the
 * pay code), 05 void and 06 refund (both need ReferNo, the refund also TransDate).
 * DxcPosTrans(DXCINPUT_STRUCT, DXCOUTPUT_STRUCT), the pre-paid card: P1 or 01 sale, 03 refund
 * (needs MisTraceNo and TraceNo), 00 sign-in.
 * Amounts are fen, 12 digits. An approved answer (RspCode "00") carries the amount and type back
 * with the terminal's next trace number, a reference made at the call and the date and time; a
 * request it cannot read gets RspCode "FF" and the reason in RspMessage.
 */
#include <stdio.h>
#include <string.h>
#include "pay_common.h"

typedef struct {
    char TransType[2], FuncID[4], TransAmount[12], TipAmount[12], TransDate[8], MisTraceNo[6];
    char CardNo[19], ExpDate[4], Track2[37], Track3[104], ReferNo[8], AuthNo[6], MultiId[12];
    char TerminalId[15], InstallmentTimes[2], PreInput[256], AddDatas[256], QRCardNO[50];
    char QROrderNo[50], PrnFeatureData[512], BillInfo[60], platId[20], operId[20];
} MIS_INPUT;

typedef struct {
    char TransType[2], CardNo[19], Amount[12], TipAmount[12], TransTime[6], TransDate[8];
    char ExpDate[4], Track2[37], Track3[104], ReferNo[8], AuthNo[6], RspCode[2], TerminalId[15];
    char MerchantId[12], YLMerchantId[15], InstallmentTimes[2], TCData[256], MerchantNameEng[50];
    char MerchantNameChs[40], TerminalTraceNo[6], TerminalBatchNo[6], IcCardId[4], BankName[20];
    char TransName[20], CardType[20], TotalInfo[800], RspMessage[100], Remark[300], WTrace[24];
    char AIDDAT[34], APPLBL[20], APPNAM[20], ElecTotal[32], SettleAmount[12], QROrderNo[50];
    char QRMemo[300], RefNum[23], platId[20], operId[20];
} MIS_OUTPUT;

typedef struct {
    char TransType[2], TransAmount[12], MisTraceNo[6], TraceNo[6], StoreName[50];
} DXC_INPUT;

typedef struct {
    char TransType[2], CardNo[19], Amount[12], TransTime[6], TransDate[8], ExpDate[4], ReferNo[12];
    char RspCode[2], TerminalId[8], MerchantId[15], MerchantNameChs[40], TerminalTraceNo[6];
    char TerminalBatchNo[6], TransName[20], CardType[20], RspMessage[100], Remark[300];
} DXC_OUTPUT;

/* fixed field -> trimmed text */
#define GET(out, field) mis_get(out, field, sizeof(field))
/* text -> fixed field, cut to its width, the rest '\0' */
#define SET(field, text) mis_set(field, text, sizeof(field))

static void mis_get(char *out, const char *field, int width)
{
    char raw[1024];

    memcpy(raw, field, width);
    raw[width] = '\0';
    pay_take(out, raw, 0, width);
}

static void mis_set(char *field, const char *text, int width)
{
    int n = (int)strlen(text);

    memset(field, 0, width);
    memcpy(field, text, n < width ? n : width);
}

/* amount field -> 12 digits, "" when it is not one */
static void mis_amount(char *out, const char *field)
{
    mis_get(out, field, 12);
    if (strlen(out) != 12 || !pay_digits(out))
        out[0] = '\0';
}

int MisPosTrans(const MIS_INPUT *in, MIS_OUTPUT *out)
{
    char type[4], amount[16], referNo[16], date[16], qrCard[64], qrOrder[64], terminal[32];
    char trace[7], now[16], ref[16], card[17];
    const char *fail = NULL, *code = "00";

    if (in == NULL || out == NULL)
        return -1;
    memset(out, 0, sizeof(*out));
    GET(type, in->TransType);
    mis_amount(amount, in->TransAmount);
    GET(referNo, in->ReferNo);
    GET(date, in->TransDate);
    GET(qrCard, in->QRCardNO);
    GET(qrOrder, in->QROrderNo);
    GET(terminal, in->TerminalId);
    if (amount[0] == '\0')
        code = "FF", fail = "报文格式错误";
    else if (strcmp(type, "00") && strcmp(type, "05") && strcmp(type, "06"))
        code = "12", fail = "交易类型不支持";
    else if (strcmp(amount, "000000000000") == 0)
        code = "13", fail = "金额无效";
    else if (strcmp(type, "00") && referNo[0] == '\0')
        code = "25", fail = "原交易参考号为空";
    else if (!strcmp(type, "06") && (strlen(date) != 8 || !pay_digits(date)))
        code = "25", fail = "原交易日期错误";
    SET(out->TransType, type);
    SET(out->Amount, amount);
    SET(out->RspCode, code);
    if (fail != NULL) {
        SET(out->RspMessage, fail);
        return 0;
    }
    pay_next_trace(trace);
    pay_now(now, sizeof(now), "%H%M%S");
    SET(out->TransTime, now);
    snprintf(ref, sizeof(ref), "%.2s%s", now, trace);
    SET(out->ReferNo, ref);
    SET(out->RefNum, ref);
    pay_now(now, sizeof(now), "%Y%m%d");
    SET(out->TransDate, now);
    SET(out->TerminalTraceNo, trace);
    SET(out->TerminalBatchNo, "000001");
    SET(out->TerminalId, terminal[0] ? terminal : "MIS00001");
    SET(out->MerchantId, "102000000001");
    if (qrCard[0] != '\0') {
        snprintf(card, sizeof(card), "%.16s", qrCard);
        SET(out->CardNo, card);
        if (qrOrder[0] == '\0')
            snprintf(qrOrder, sizeof(qrOrder), "%s%s", now, trace);
        SET(out->QROrderNo, qrOrder);
    } else {
        pay_card(card, trace);
        SET(out->CardNo, card);
    }
    SET(out->RspMessage, !strcmp(type, "00") ? "交易成功" : (!strcmp(type, "05") ? "撤销成功" : "退货成功"));
    return 0;
}

int DxcPosTrans(const DXC_INPUT *in, DXC_OUTPUT *out)
{
    char type[4], amount[16], misTrace[8], traceNo[8], trace[7], now[16], ref[16], card[17];
    const char *fail = NULL, *code = "00", *done;

    if (in == NULL || out == NULL)
        return -1;
    memset(out, 0, sizeof(*out));
    GET(type, in->TransType);
    mis_amount(amount, in->TransAmount);
    GET(misTrace, in->MisTraceNo);
    GET(traceNo, in->TraceNo);
    if (strcmp(type, "00") && amount[0] == '\0')
        code = "FF", fail = "报文格式错误";
    else if (strcmp(type, "P1") && strcmp(type, "01") && strcmp(type, "03") && strcmp(type, "00"))
        code = "12", fail = "交易类型不支持";
    else if (strcmp(type, "00") && strcmp(amount, "000000000000") == 0)
        code = "13", fail = "金额无效";
    else if (!strcmp(type, "03") && (misTrace[0] == '\0' || traceNo[0] == '\0'))
        code = "25", fail = "原交易凭证或流水为空";
    SET(out->TransType, type);
    SET(out->Amount, amount);
    SET(out->RspCode, code);
    if (fail != NULL) {
        SET(out->RspMessage, fail);
        return 0;
    }
    done = !strcmp(type, "00") ? "签到成功" : (!strcmp(type, "03") ? "退货成功" : "消费成功");
    pay_next_trace(trace);
    pay_now(now, sizeof(now), "%H%M%S");
    SET(out->TransTime, now);
    snprintf(ref, sizeof(ref), "%s%s", now, trace);
    SET(out->ReferNo, ref);
    pay_now(now, sizeof(now), "%Y%m%d");
    SET(out->TransDate, now);
    SET(out->TerminalTraceNo, trace);
    SET(out->TerminalBatchNo, "000001");
    SET(out->TerminalId, "DXC00001");
    SET(out->MerchantId, "102000000000002");
    pay_card(card, trace);
    SET(out->CardNo, card);
    SET(out->TransName, done);
    SET(out->RspMessage, done);
    return 0;
}
