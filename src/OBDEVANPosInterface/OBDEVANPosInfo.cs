/*
 * Holds the request and reply fields of one bank-terminal transaction as plain settable
 * properties, with no logic of its own. An untouched object has transaction type "05", a zero
 * amount, 20-space strings in the two terminal fields and empty strings everywhere else.
 */
namespace OBDEVANPosInterface
{
    public class OBDEVANPosInfo
    {
        /// <summary>
        /// Defaults to "05". The TransType summary lists 05, 06 and 07, but the setter accepts any
        /// string.
        /// </summary>
        private string _transType = "05";               //TRANS_TYPE
        /// <summary>
        /// Kept as a decimal so that money amounts stay exact; it starts at zero.
        /// </summary>
        private decimal _transAmount = 0;               //TRANS_AMOUNT
        private string _multiId = string.Empty;         //MULTIID
        private string _misTraceNo = string.Empty;      //MIS_TRACE_NO
        private string _billInfo = string.Empty;         //BILL_INFO
        /// <summary>
        /// Twenty spaces by default, like _operId. The setter accepts any length, so the
        /// 20-character width holds only until a value is assigned.
        /// </summary>
        private string _platId = new string(' ', 20);   //终端比送日期时间
        private string _operId = new string(' ', 20); //终端编号
        /// <summary>
        /// This field and the ones below start empty and change only through their setters; the
        /// type never fills them itself.
        /// </summary>
        private string _message = string.Empty;         //MESSAGE
        private string _creditCode = string.Empty;      //交行应答码
        private string _vouchCode = string.Empty;       //交行流水号
        private string _tradeDate = string.Empty;       //交易日期
        private string _referNo = string.Empty;         //交易参考号
        private string _terminalId = string.Empty;      //中心终端编号
        private string _qRCardNO = string.Empty;        //二维码中的卡号
        private string _qROrderNo = string.Empty;       //二维码中的订单号

        /// <summary>
        /// 交易类型(05:消费撤销 06 退货 07 查询)
        /// </summary>
        public string TransType
        {
            // Every getter returns its backing field unchanged, and every setter stores the value
            // without checking it, so a null can replace any default.
            get { return _transType; }
            set { _transType = value; }
        }

        /// <summary>
        /// 交易金额
        /// </summary>
        public decimal TransAmount
        {
            get { return _transAmount; }
            set { _transAmount = value; }
        }

        /// <summary>
        ///  多元账号
        /// </summary>
        public string MultiId
        {
            get { return _multiId; }
            set { _multiId = value; }
        }
        
        /// <summary>
        ///  外系统流水号
        /// </summary>
        public string MisTraceNo
        {
            get { return _misTraceNo; }
            set { _misTraceNo = value; }
        }

        /// <summary>
        ///  账单信息
        /// </summary>
        public string BillInfo
        {
            get { return _billInfo; }
            set { _billInfo = value; }
        }

        /// <summary>
        ///  终端编号
        /// </summary>
        public string PlatId
        {
            get { return _platId; }
            set { _platId = value; }
        }

        /// <summary>
        ///  终端操作员
        /// </summary>
        public string OperId
        {
            get { return _operId; }
            set { _operId = value; }
        }

        /// <summary>
        ///  返回数据
        /// </summary>
        public string Message
        {
            get { return _message; }
            set { _message = value; }
        }

        /// <summary>
        ///  应答码
        /// </summary>
        public string CreditCode
        {
            get { return _creditCode; }
            set { _creditCode = value; }
        }

        /// <summary>
        ///  交行流水号
        /// </summary>
        public string VouchCode
        {
            get { return _vouchCode; }
            set { _vouchCode = value; }
        }

        /// <summary>
        ///  交易日期
        /// </summary>
        public string TradeDate
        {
            get { return _tradeDate; }
            set { _tradeDate = value; }
        }

        /// <summary>
        ///  交易参考号
        /// </summary>
        public string ReferNo
        {
            get { return _referNo; }
            set { _referNo = value; }
        }

        /// <summary>
        /// 中心终端编号
        /// </summary>
        public string TerminalId
        {
            get { return _terminalId; }
            set { _terminalId = value; }
        }

        /// <summary>
        /// 二维码中的卡号
        /// </summary>
        public string QRCardNO
        {
            get { return _qRCardNO; }
            set { _qRCardNO = value; }
        }

        /// <summary>
        /// 二维码中的订单号
        /// </summary>
        public string QROrderNo
        {
            get { return _qROrderNo; }
            set { _qROrderNo = value; }
        }
    }
}
