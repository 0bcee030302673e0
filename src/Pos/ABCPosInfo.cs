/*
 * 农业银行POS一笔交易的请求与应答字段(共同字段见 PosInfo)，另带送往终端的二维码付款码和备注。
 */
namespace Pos
{
    /// <summary>
    /// Adds the customer's QR payment code and a memo to the common PosInfo fields. Both start
    /// empty rather than null, though their setters store a null as given.
    /// </summary>
    public class ABCPosInfo : PosInfo
    {
        private string _qrCode = string.Empty;
        private string _memoInfo = string.Empty;

        /// <summary>
        /// 二维码付款码
        /// </summary>
        public string QrCode
        {
            get { return _qrCode; }
            set { _qrCode = value; }
        }

        /// <summary>
        /// 备注
        /// </summary>
        public string MemoInfo
        {
            get { return _memoInfo; }
            set { _memoInfo = value; }
        }
    }
}
