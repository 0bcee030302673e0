/*
 * 杉德POS一笔交易的请求与应答字段。SandPosPayAsync 从请求填入，SandPos.Pay 补齐应答后整个对象
 * 序列化进 200 回复，所以属性名就是回复的字段名。字符串默认为空串，不为 null。
 */
namespace SandPosInterface
{
    /// <summary>
    /// SandPosInfo does not derive from PosInfo. It declares its own TradeMoney, VoucherCode,
    /// ReferenceCode, TradeDate and Message, with the same names and types, and adds fields
    /// specific to this terminal.
    /// </summary>
    public class SandPosInfo
    {
        /// <summary>
        /// All string fields default to empty, not null, but the setters accept null.
        /// </summary>
        private string _sandPayType = string.Empty;     //卡类型
        private string _sandTransType = string.Empty;   //交易类型
        /// <summary>
        /// A decimal holds the amount in yuan exactly and starts at 0. The setter accepts any
        /// value.
        /// </summary>
        private decimal _tradeMoney = 0;                //交易金额
        private string _tradeCode = string.Empty;       //POS流水号
        private string _storeCode = string.Empty;       //商户号
        private string _operatorCode = string.Empty;    //操作员号
        /// <summary>
        /// The default of 1 means the first serial port, since numbering starts at 1. The COM
        /// setter takes any int, including 0 or negative values.
        /// </summary>
        private int _com = 1;                           //串口号，从1开始
        private string _voucherCode = string.Empty;     //凭证号
        private string _referenceCode = string.Empty;   //交易参考号
        private string _tradeDate = string.Empty;       //交易日期
        private string _message = string.Empty;         //返回信息

        /// <summary>
        /// 卡类型
        /// </summary>
        public string SandPayType
        {
            get { return _sandPayType; }
            set { _sandPayType = value; }
        }

        /// <summary>
        /// 交易类型
        /// </summary>
        public string SandTransType
        {
            get { return _sandTransType; }
            set { _sandTransType = value; }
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
        /// POS流水号
        /// </summary>
        public string TradeCode
        {
            // TradeCode, the terminal's serial number, is a separate value from VoucherCode and
            // ReferenceCode, and each has its own property.
            get { return _tradeCode; }
            set { _tradeCode = value; }
        }

        /// <summary>
        /// 商户号
        /// </summary>
        public string storeCode
        {
            // storeCode and operatorCode start with a lower-case letter, unlike the other
            // properties. Since the object is serialized whole, the reply carries these exact
            // spellings.
            get { return _storeCode; }
            set { _storeCode = value; }
        }

        /// <summary>
        /// 操作员号
        /// </summary>
        public string operatorCode
        {
            get { return _operatorCode; }
            set { _operatorCode = value; }
        }

        /// <summary>
        /// 串口号
        /// </summary>
        public int COM
        {
            get { return _com; }
            set { _com = value; }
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
        /// 交易参考号
        /// </summary>
        public string ReferenceCode
        {
            get { return _referenceCode; }
            set { _referenceCode = value; }
        }

        /// <summary>
        /// 交易日期
        /// </summary>
        public string TradeDate
        {
            // Unlike PosInfo.TradeDate, no date format is stated for this field, and the text is
            // kept as given.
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
    }
}
