/*
 * Carries one card transaction's details between callers as text: store, counter and operator
 * identifiers, card type and number, bill number, amounts, card balance, a returned message and a
 * refund flag. Each property only reads or writes its private backing field, with no checks,
 * trimming or conversion.
 */
namespace BrariRix
{
    /// <summary>
    /// Amounts and balance are stored as strings, so parsing and formatting them is left to the
    /// code that sets or reads them.
    /// </summary>
    public class CYRIBEXPayInfo
    {
        #region 公共属性，直接设置与获取交易信息
        /// <summary>
        /// 店铺编号
        /// </summary>
        public string storeCode
        {
            get { return _storeCode; }
            set { _storeCode = value; }
        }
        /// <summary>
        /// 柜台号
        /// </summary>
        public string counterNumber
        {
            get { return _counterNumber; }
            set { _counterNumber = value; }
        }
        /// <summary>
        /// 柜台经办号
        /// </summary>
        public string operatorNumber
        {
            get { return _operatorNumber; }
            set { _operatorNumber = value; }
        }
        /// <summary>
        /// 卡类型:01校园卡
        /// </summary>
        public string cardType
        {
            get { return _cardType; }
            set { _cardType = value; }
        }
        /// <summary>
        /// 电子账本账单号(6位,全数字)
        /// </summary>
        public string billNumber
        {
            // This setter does not check the six-digit numeric format named in the summary; any
            // string, including null, is stored as given.
            get { return _billNumber; }
            set { _billNumber = value; }
        }
        /// <summary>
        /// 本单支付金额
        /// </summary>
        public string thisSaleMoney
        {
            get { return _thisSaleMoney; }
            set { _thisSaleMoney = value; }
        }
        /// <summary>
        /// 消费总额
        /// </summary>
        public string saleMoney
        {
            get { return _saleMoney; }
            set { _saleMoney = value; }
        }
        /// <summary>
        /// 返回
        /// </summary>
        public string message
        {
            get { return _message; }
            set { _message = value; }
        }
        /// <summary>
        /// 卡余额
        /// </summary>
        public string cardBalance
        {
            get { return _cardBalance; }
            set { _cardBalance = value; }
        }
        /// <summary>
        /// 卡号码
        /// </summary>
        public string cardNumber
        {
            get
            {
                return _cardNumber;
            }

            set
            {
                _cardNumber = value;
            }
        }
        /// <summary>
        /// 是否退款
        /// </summary>
        public string isBack
        {
            get
            {
                return _isBack;
            }

            set
            {
                _isBack = value;
            }
        }
        #endregion

        #region 私有字段
        /// <summary>
        /// Every backing field starts non-null, so each getter on a fresh instance returns an empty
        /// string, except cardType, until a caller assigns something else.
        /// </summary>
        private string _storeCode = "";
        private string _counterNumber = "";
        private string _operatorNumber = "";
        /// <summary>
        /// Defaults to "01", the value the summary lists for a campus card, so that card type needs
        /// no explicit assignment.
        /// </summary>
        private string _cardType = "01";
        private string _billNumber = "";
        private string _thisSaleMoney = "";
        private string _saleMoney = "";
        private string _message = "";
        private string _cardBalance = "";
        private string _cardNumber = "";
        private string _isBack = "";
        #endregion
    }
}
