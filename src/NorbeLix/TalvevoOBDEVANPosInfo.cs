/*
 * 工银澳门POS一笔交易的请求与应答字段。TalvevoOBDEVANPosPayAsync 从请求填入，
 * TalvevoOBDEVANPos.Pay 补齐应答后整个对象序列化进 200 回复。金额以文本保存。
 * 字符串默认为空串，不为 null。
 */
namespace NorbeLix
{
    public class TalvevoOBDEVANPosInfo
    {
        private string _transType = string.Empty;       //交易类型
        private string _transAmount = string.Empty;     //交易金额
        private string _vouchCode = string.Empty;       //POS流水号(账单号)
        private string _tradeDate = string.Empty;       //交易日期时间
        private string _terminalId = string.Empty;      //终端号
        private string _merchantID = string.Empty;      //商户号
        private string _bankNo = string.Empty;          //卡号或商户单号
        private string _referNo = string.Empty;         //授权号
        private string _qRCardNO = string.Empty;        //二维码中的卡号
        private string _qROrderNo = string.Empty;       //二维码中的订单号
        private string _message = string.Empty;         //返回信息

        /// <summary>
        /// 交易类型(00刷卡 01撤销 02退货 03-05微信 06-08支付宝 09-11 e支付)
        /// </summary>
        public string TransType
        {
            get { return _transType; }
            set { _transType = value; }
        }

        /// <summary>
        /// 交易金额
        /// </summary>
        public string TransAmount
        {
            get { return _transAmount; }
            set { _transAmount = value; }
        }

        /// <summary>
        /// POS流水号
        /// </summary>
        public string VouchCode
        {
            get { return _vouchCode; }
            set { _vouchCode = value; }
        }

        /// <summary>
        /// 交易日期
        /// </summary>
        public string TradeDate
        {
            get { return _tradeDate; }
            set { _tradeDate = value; }
        }

        /// <summary>
        /// 终端号
        /// </summary>
        public string TerminalId
        {
            get { return _terminalId; }
            set { _terminalId = value; }
        }

        /// <summary>
        /// 商户号
        /// </summary>
        public string MerchantID
        {
            get { return _merchantID; }
            set { _merchantID = value; }
        }

        /// <summary>
        /// 卡号或商户单号
        /// </summary>
        public string BankNo
        {
            get { return _bankNo; }
            set { _bankNo = value; }
        }

        /// <summary>
        /// 授权号
        /// </summary>
        public string ReferNo
        {
            get { return _referNo; }
            set { _referNo = value; }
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
