/*
 * 银联商务POS一笔交易的请求与应答字段。BankPosPayAsync 从请求填入，BankPos.Pay 补齐应答后
 * 整个对象序列化进 200 回复，所以属性名就是回复的字段名。字符串默认为空串，不为 null。
 */
namespace BankPosInterface
{
    /// <summary>
    /// Pay takes the object by ref and writes the reply into it, so after a call the same instance
    /// holds both what was sent and what came back.
    /// </summary>
    public class BankPosInfo
    {
        /// <summary>
        /// The setters store null as given. Fix then sends spaces for that field, while FixNumber
        /// sends 1s for StoreCode and OperatorCode.
        /// </summary>
        private string _bankPosType = string.Empty;
        private string _settling = string.Empty;
        private decimal _tradeMoney = 0;
        private string _storeCode = string.Empty;
        private string _operatorCode = string.Empty;
        private string _referenceCode = string.Empty;
        private string _voucherCode = string.Empty;
        private string _tradeDate = string.Empty;
        private string _wXPayCode = string.Empty;
        private string _creditCode = string.Empty;
        private string _message = string.Empty;

        /// <summary>
        /// 交易类型(00银行卡消费 01微信付款码 02支付宝付款码 03消费撤销 04退货)
        /// </summary>
        public string BankPosType
        {
            // This is sent as the first two characters of the request; longer values are cut and
            // shorter ones padded with spaces.
            get { return _bankPosType; }
            set { _bankPosType = value; }
        }

        /// <summary>
        /// 卡类型(结算方式)
        /// </summary>
        public string Settling
        {
            get { return _settling; }
            set { _settling = value; }
        }

        /// <summary>
        /// 交易金额(元)
        /// </summary>
        public decimal TradeMoney
        {
            // Pay sends the absolute value, so -3.20 and 3.20 both go out as "000000000320".
            get { return _tradeMoney; }
            set { _tradeMoney = value; }
        }

        /// <summary>
        /// 门店(商户号)
        /// </summary>
        public string StoreCode
        {
            get { return _storeCode; }
            set { _storeCode = value; }
        }

        /// <summary>
        /// 操作员号
        /// </summary>
        public string OperatorCode
        {
            get { return _operatorCode; }
            set { _operatorCode = value; }
        }

        /// <summary>
        /// 交易参考号
        /// </summary>
        public string ReferenceCode
        {
            // This is sent as the 12-character original reference and, on success, replaced by the
            // reply's reference at full width.
            get { return _referenceCode; }
            set { _referenceCode = value; }
        }

        /// <summary>
        /// 凭证号
        /// </summary>
        public string VoucherCode
        {
            // This works like ReferenceCode, at 6 characters.
            get { return _voucherCode; }
            set { _voucherCode = value; }
        }

        /// <summary>
        /// 交易日期yyyyMMdd
        /// </summary>
        public string TradeDate
        {
            // This is sent at 8 characters and replaced by the reply's date on success.
            get { return _tradeDate; }
            set { _tradeDate = value; }
        }

        /// <summary>
        /// 微信或者支付宝付款码
        /// </summary>
        public string WXPayCode
        {
            // This is cut or space-padded to 20 characters in the request.
            get { return _wXPayCode; }
            set { _wXPayCode = value; }
        }

        /// <summary>
        /// 卡号
        /// </summary>
        public string CreditCode
        {
            // This is written only on success, trimmed from the reply's 20-character field; a
            // failed call leaves the previous value.
            get { return _creditCode; }
            set { _creditCode = value; }
        }

        /// <summary>
        /// 返回信息
        /// </summary>
        public string Message
        {
            // Pay writes this on every path: the reply text, a fixed unknown-error text or an
            // exception message.
            get { return _message; }
            set { _message = value; }
        }
    }
}
