/*
 * Stands in for the ECR records of the bank terminal's .NET payment SDK (namespace PaymentAPI) that
 * TalvevoOBDEVANPos.cs passes to EFT_Payment.Payment_API: the response of one transaction as text
 * fields, and the totals summary (created by the caller, not read). Only the members the bridge
 * reads are declared.
 */
namespace PaymentAPI
{
    public struct ECR_RESPONSE
    {
        public string STATUS;       //Approved, Declined, Cancelled, CommError, Rejected, NotSupported, Timeout, AlreadyVoided
        public string TRACE;        //POS流水号 6位
        public string DATE;         //交易日期 yyyy-MM-dd
        public string TIME;         //交易时间 HHmmss
        public string APPCODE;      //授权码
        public string PAN;          //卡号
        public string AMT;          //交易金额 ***.**
        public string TERMINALID;   //终端号
        public string MERCHANTID;   //商户号
        public string REFNUM;       //参考号
        public string ECRREF;       //ECR参考号
        public string ORDERNUM;     //扫码交易的商户单号
    }

    public struct ECR_SUMMARY
    {
        public string STATUS;       //终端状态
    }
}
