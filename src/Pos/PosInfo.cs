/*
 * 银行POS一笔交易的共同字段：ABCPosInfo、PinganPosInfo、COMMPosInfo 由此派生，各自的 Pay 从请求
 * 填入、补齐应答后整个对象序列化进 200 回复，所以属性名就是回复的字段名。字符串默认为空串，不为 null。
 */
namespace Pos
{
    /// <summary>
    /// PosInfo is a plain holder with no checks or logic, and nothing here runs between a setter
    /// and its getter.
    /// </summary>
    public class PosInfo
    {
        /// <summary>
        /// Every string field starts as an empty string, but the setters store whatever they are
        /// given, so a null assigned later stays null.
        /// </summary>
        private string _posType = string.Empty;
        /// <summary>
        /// A decimal keeps yuan amounts exact, so 0.1 + 0.2 is exactly 0.3. The amount starts at 0,
        /// and the setter accepts any value, including zero or negatives.
        /// </summary>
        private decimal _tradeMoney = 0;
        private string _referenceCode = string.Empty;
        private string _voucherCode = string.Empty;
        private string _tradeDate = string.Empty;
        private string _message = string.Empty;
        private string _bankName = string.Empty;
        private string _creditCode = string.Empty;

        /// <summary>
        /// 交易类型(两位交易码，原样送往终端)
        /// </summary>
        public string PosType
        {
            // A string keeps a leading zero in the two-digit code, so "01" reaches the terminal as
            // "01" and not as 1.
            get { return _posType; }
            set { _posType = value; }
        }

        /// <summary>
        /// 交易金额(元)
        /// </summary>
        public decimal TradeMoney
        {
            get { return _tradeMoney; }
            set { _tradeMoney = value; }
        }

        /// <summary>
        /// 交易参考号
        /// </summary>
        public string ReferenceCode
        {
            get { return _referenceCode; }
            set { _referenceCode = value; }
        }

        /// <summary>
        /// 凭证号
        /// </summary>
        public string VoucherCode
        {
            get { return _voucherCode; }
            set { _voucherCode = value; }
        }

        /// <summary>
        /// 交易日期yyyyMMdd
        /// </summary>
        public string TradeDate
        {
            // The date is only stored as text; nothing here checks that it has eight digits or is
            // a real date.
            get { return _tradeDate; }
            set { _tradeDate = value; }
        }

        /// <summary>
        /// 返回信息
        /// </summary>
        public string Message
        {
            get { return _message; }
            set { _message = value; }
        }

        /// <summary>
        /// 发卡行
        /// </summary>
        public string BankName
        {
            get { return _bankName; }
            set { _bankName = value; }
        }

        /// <summary>
        /// 卡号
        /// </summary>
        public string CreditCode
        {
            // The card number is stored and returned exactly as set; nothing here masks, trims or
            // validates it.
            get { return _creditCode; }
            set { _creditCode = value; }
        }
    }
}
