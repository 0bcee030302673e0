/*
 * Drives card and QR payment terminals through native libraries, with one class per terminal
 * family. Each Pay method turns the absolute trade amount into a 12-digit count of cents and
 * forces the store and operator codes to 8 characters. It then calls the native entry point inside
 * a try block, writes the outcome back into the ref info object, and returns true only on a
 * success code. ABCPos is reached through a single lazily created instance whose first access
 * initializes the device; COMMPos and PingAnPos expose static Pay methods. COMMPos exchanges JSON
 * built from COMMPayIn and read into COMMPayOut, while PingAnPos exchanges fixed-width text cut at
 * fixed positions. A packed struct in the second namespace describes a fixed-layout input block
 * for native calls.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using POSDLL;
using Print;


namespace Pos
{
    /// <summary>
    /// The constructor is private, so callers reach this class only through Instance, and that
    /// getter is where device initialization happens.
    /// </summary>
    public class ABCPos
    {
        private static bool ispaying = false;
        /// <summary>
        /// Stays null until the first read of Instance, which is also the moment FT_Init runs.
        /// </summary>
        private static ABCPos instance = null;

        public static ABCPos Instance
        {
            get
            {
                // On the first read the object is created and FT_Init is called; later reads
                // return the stored object and skip initialization. Within this class only this
                // getter calls FT_Init.
                if (instance == null)
                {
                    instance = new ABCPos();
                    FT_Init();
                }
                return instance;
            }
        }
        private ABCPos() { }

        /// <summary>
        /// 初始化设备
        /// </summary>
        /// <returns></returns>
        [DllImport("FTDaZhangGui.dll", EntryPoint = "FT_Init")]
        public static extern int FT_Init();

        /// <summary>
        /// 获取机器序列号
        /// </summary>
        /// <returns></returns>
        [DllImport("FTDaZhangGui.dll", EntryPoint = "FT_GetDeviceSN")]
        private static extern int FT_GetDeviceSN(StringBuilder output);

        /// <summary>
        /// 发起二维码交易
        /// </summary>
        /// <returns></returns>
        [DllImport("FTDaZhangGui.dll", EntryPoint = "FT_GetQRcode_SN")]
        private static extern int FT_GetQRcode_SN(int nOutTime, StringBuilder sQRCode, StringBuilder sDevSN);

        /// <summary>
        /// 交易
        /// </summary>
        /// <returns></returns>
        [DllImport("FTDaZhangGui.dll", EntryPoint = "FT_DealEx")]
        private static extern int FT_DealEx(int nOutTime, string sAmount, Boolean bUseOutOrder,
           StringBuilder sOrderNum, StringBuilder sBankOrder, StringBuilder sCardNum, StringBuilder sMerchantID,
           StringBuilder sPayTime, StringBuilder sPayWay, StringBuilder sCouponAmout, StringBuilder sLastErrMsg);


        /// <summary>
        /// 退货交易
        /// </summary>
        /// <returns></returns>
        [DllImport("FTDaZhangGui.dll", EntryPoint = "FT_Refund")]
        private static extern int FT_Refund(string sOrderNum, string sAmount, StringBuilder sLastErrMsg);



/// <summary>
/// Runs a sale or refund chosen by oInfo.PosType and reports back through oInfo. On a sale success,
/// Message, BankName, CreditCode, VoucherCode and ReferenceCode are overwritten; a refund success
/// sets only Message and BankName. On failure only Message changes, and for return codes not
/// handled below it keeps its earlier value.
/// </summary>
public bool Pay(string storeCode, string operatorCode, ref ABCPosInfo oInfo)
        {
            bool isSuccess = false;
            // The sign is dropped, so an amount passed as negative is sent as positive.
            decimal tradeMoney = Math.Abs(oInfo.TradeMoney);
            // Multiplies by 100 and formats as 12 zero-padded digits, so 5.00 becomes 500 and then
            // 000000000500. Convert.ToInt32 rounds half to even and throws OverflowException above
            // Int32.MaxValue cents; this happens before the try block, so the exception reaches
            // the caller.
            string tradeMoneyStr = Convert.ToInt32(tradeMoney * 100).ToString("000000000000");

            Random random = new Random();
            // Random.Next excludes its upper bound, so pos is 100 to 998 and always three digits.
            // Below, a code IsNumber rejects becomes eight '1's, a longer code keeps its first 8
            // characters, and a shorter one is right-padded with spaces, so 123 becomes 123 plus
            // five spaces.
            int pos = random.Next(100, 999);
            //商户号
            if (!IsNumber(storeCode))
                storeCode = new string('1', 8);
            else if (storeCode.Length > 8)
                storeCode = storeCode.Substring(0, 8);
            else if (storeCode.Length < 8)
                storeCode += new string(' ', 8 - storeCode.Length);
            //操作员号
            if (!IsNumber(operatorCode))
                operatorCode = new string('1', 8);
            else if (operatorCode.Length > 8)
                operatorCode = operatorCode.Substring(0, 8);
            else if (operatorCode.Length < 8)
                operatorCode += new string(' ', 8 - operatorCode.Length);
            //原交易参考号
            string originRefCode = oInfo.ReferenceCode;
            // The reference code is cut or right-padded to exactly 40 characters; a 12-character
            // reference gains 28 spaces. This padded value is what a refund passes to FT_Refund.
            if (originRefCode.Length > 40)
                originRefCode = originRefCode.Substring(0, 40);
            else if (originRefCode.Length < 40)
                originRefCode += new string(' ', 40 - originRefCode.Length);
            //原交易凭证号
            string originTraceCode = oInfo.VoucherCode;
            // The voucher code gets the same 40-character treatment as the reference.
            if (originTraceCode.Length > 40)
                originTraceCode = originTraceCode.Substring(0, 40);
            else if (originTraceCode.Length < 40)
                originTraceCode += new string(' ', 40 - originTraceCode.Length);
            // Assembles, in order: a leading space, the two 8-character codes, PosType, the
            // 12-digit amount, TradeDate, the two 40-character codes, QrCode, the three-digit pos
            // and MemoInfo. Fields not padded here keep the caller's length, so every later
            // position shifts with them. 189 is only the starting capacity; the builder grows past
            // it.
            StringBuilder stringBuilder = new StringBuilder(189);
            stringBuilder.Append(" ");
            stringBuilder.Append(storeCode);
            stringBuilder.Append(operatorCode);
            stringBuilder.Append(oInfo.PosType);
            stringBuilder.Append(tradeMoneyStr);
            stringBuilder.Append(oInfo.TradeDate);
            stringBuilder.Append(originRefCode);
            stringBuilder.Append(originTraceCode);
            stringBuilder.Append(oInfo.QrCode);
            stringBuilder.Append(pos);
            stringBuilder.Append(oInfo.MemoInfo);
            // Logs the formatted 12-digit amount rather than the decimal, so the log shows exactly
            // the text handed to the device.
            Logger.WriteLine("OutputDetail:交易金额：" + tradeMoneyStr);
            Logger.WriteLine("OutputDetail:交易类型：" + oInfo.PosType);
            // For a StringBuilder parameter, the marshaler passes an unmanaged buffer sized by its
            // capacity, so each output field can hold at most 256 characters. The buffers are read
            // only after the native call returns.
            StringBuilder sOrderNum = new StringBuilder(256);
            StringBuilder sBankOrder = new StringBuilder(256);
           //卡号
            StringBuilder sCardNum = new StringBuilder(256);
            StringBuilder sMerchantID = new StringBuilder(256);
            StringBuilder sPayTime = new StringBuilder(256);
            StringBuilder sPayWay = new StringBuilder(256);
            StringBuilder sCouponAmout = new StringBuilder(256);
            StringBuilder sLastErrMsg = new StringBuilder(256);

            try
            {
                // PosType is compared as text: exactly "00" selects the FT_DealEx path, and every
                // other value, including an empty one, takes the refund path.
                if (oInfo.PosType.ToString() == "00")
                {
                    // Passes 120 as nOutTime and false as bUseOutOrder, so no caller order number
                    // is supplied. On return the buffers hold the device's results, and only the
                    // card number, bank order and order number are copied out.
                    int iRet = FT_DealEx(120, tradeMoneyStr, false, sOrderNum, sBankOrder, sCardNum, sMerchantID, sPayTime, sPayWay, sCouponAmout, sLastErrMsg);
                    if (iRet == 0)
                    {
                        isSuccess = true;
                        oInfo.Message = "交易成功";
                        oInfo.BankName = "农业银行";
                        oInfo.CreditCode = sCardNum.ToString();
                        // The bank order goes into VoucherCode and the device order into
                        // ReferenceCode, replacing the values the padded codes above were built
                        // from. A later refund reads its original reference from ReferenceCode.
                        oInfo.VoucherCode = sBankOrder.ToString();
                        oInfo.ReferenceCode = sOrderNum.ToString();
                        Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VoucherCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferenceCode);
                    }
                    else if (iRet == 1)
                    {
                        // Code 1 carries the device's own error text in sLastErrMsg; codes 2, 3, 4
                        // and -1 get fixed texts instead.
                        oInfo.Message = sLastErrMsg.ToString();
                    }
                    else if (iRet == 2)
                    {
                        oInfo.Message = "交易超时";
                    }
                    else if (iRet == 3)
                    {
                        oInfo.Message = "用户取消";
                    }
                    else if (iRet == 4)
                    {
                        oInfo.Message = "获取优惠券信息失败";
                    }
                    else if (iRet == -1)
                    {
                        oInfo.Message = "函数执行失败";
                    }
                }
                else
                {
                    // Passes the 40-character space-padded reference and the same 12-digit amount.
                    // Only codes 0 and 1 are mapped, so any other code leaves Message as it was
                    // and Pay returns false.
                    int iRet = FT_Refund(originRefCode, tradeMoneyStr, sLastErrMsg);
                    if (iRet == 0)
                    {
                        isSuccess = true;
                        oInfo.Message = "退款成功";
                        oInfo.BankName = "农业银行";
                        // This path does not overwrite the voucher or reference, so the log shows
                        // the values the caller supplied.
                        Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VoucherCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferenceCode);
                    }
                    else if (iRet == 1)
                    {
                        oInfo.Message = sLastErrMsg.ToString();
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure in the native call, such as DllNotFoundException or
                // EntryPointNotFoundException, becomes the message text, and Pay returns false
                // instead of throwing.
                oInfo.Message = ex.Message;
            }

            return isSuccess;
        }
        /// <summary>
        /// 按字节截取字符串
        /// </summary>
        /// <returns></returns>
        private string GBKSubstring(string s, int starIndex, int len)
        {
            // Encodes the whole string as GB2312, where a Chinese character takes two bytes and
            // ASCII takes one, then decodes len bytes from starIndex with the system default code
            // page. Offsets count bytes, so for "中ab" a start of 2 lands on a. A range past the
            // byte array throws ArgumentOutOfRangeException.
            byte[] bytes = Encoding.GetEncoding("GB2312").GetBytes(s.ToCharArray());
            return Encoding.Default.GetString(bytes, starIndex, len);
        }


        /// <summary>
        /// 根据代码获取银行名称
        /// </summary>
        /// <param name="bankCode"></param>
        /// <returns></returns>
        private string GetBankName(string bankCode)
        {
            // Maps a four-character issuer code to a display name, and several codes share one
            // name. A null, empty or unlisted code falls to default and gives UNKNOWN.
            switch (bankCode)
            {
                case "0100":
                    return "邮政储汇";
                case "0102":
                    return "工商银行";
                case "0103":
                    return "农业银行";
                case "0104":
                    return "中国银行";
                case "0105":
                    return "建设银行";
                case "0301":
                    return "交通银行";
                case "0302":
                    return "中信银行";
                case "0303":
                    return "光大银行";
                case "0304":
                    return "华夏银行";
                case "0305":
                    return "民生银行";
                case "0306":
                    return "广发银行";
                case "0307":
                    return "深发银行";
                case "0308":
                    return "招商银行";
                case "0309":
                    return "兴业银行";
                case "0310":
                    return "浦发银行";
                case "0316":
                    return "浙商银行";
                case "0401":
                    return "上海银行";
                case "0402":
                    return "农信社";
                case "6501":
                    return "农商行";
                case "0403":
                    return "北京银行";
                case "0408":
                    return "宁波银行";
                case "6408":
                    return "宁波银行";
                case "0423":
                    return "杭州商行";
                case "0410":
                    return "平安银行";
                case "0424":
                    return "南京银行";
                case "0319":
                    return "花旗银行";
                case "0320":
                    return "东亚银行";
                case "0322":
                    return "渣打银行";
                case "0315":
                    return "上海银行";
                case "1401":
                    return "农商行";
                case "0VIS":
                    return "VISA";
                case "0MCC":
                    return "MASTER";
                case "0MAE":
                    return "MAESTRO";
                default:
                    return "UNKNOWN";
            }
        }

        /// <summary>
        /// Cuts two fixed response strings with both ways of counting: Substring counts characters,
        /// while cutSubstring counts display width with Chinese characters as 2. Where double-width
        /// text precedes a field, the same number points to different places in the two methods.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            //208-212：交易金额
            //214-220：交易凭证号
            //220-232：系统参考号
            //232-238：批次号
            //238-
            string cmdResult = @"A1310100交易成功                                998   111111000000000040000062102310059770749张三                                    767660026212261001084812475271000010220180302143420012345143420414423632355      000088                                                   S1 ";
            string cmdResult2 = @"A1310100交易成功                                998   111111000000000010002003102310070110868样本贸易股份集团测试便利商行样本部      318090016212261001084812475271000010220180302142739012345142739400831636625      000061                                                   S1 ";
            string tradeMoneyres = cmdResult.Substring(200, 6);
            string tradeMoneyres2 = cmdResult2.Substring(200, 6);
            // Takes the prefix whose width reaches 220 and then keeps the last 6 characters of
            // that prefix as the voucher.
            string voucher = cutSubstring(cmdResult, 220);
            string voucher2 = cutSubstring(cmdResult2, 220);
            voucher = voucher.Substring(voucher.Length - (6), 6);
            voucher2 = voucher2.Substring(voucher2.Length - (6), 6);
            // Takes the prefix of width 202 and keeps its last 12 characters as the reference.
            string reference = cutSubstring(cmdResult, 202);
            string reference2 = cutSubstring(cmdResult2, 202);
            reference = reference.Substring(reference.Length - (12), 12);
            reference2 = reference2.Substring(reference2.Length - (12), 12);


        }

        /// <summary>
        /// Returns the longest prefix of str whose display width is at most length. A character
        /// whose high UTF-16 byte is nonzero counts 2, and any other counts 1.
        /// </summary>
        private string cutSubstring(string str, int length)
        {
            // A null or empty string, or a negative length, gives an empty string; a length of 0
            // skips the loop and also gives an empty string.
            if (string.IsNullOrEmpty(str) || length < 0)
            {
                return "";
            }
            // Encoding.Unicode is little-endian UTF-16, so each character is two bytes: its low
            // byte sits at an even index and its high byte at the following odd index.
            byte[] bytes = Encoding.Unicode.GetBytes(str);
            int n = 0; //  表示当前的字节数 
            int i = 0; //  要截取的字节数
            // Each character adds 1 at its low byte and 1 more at its high byte when that byte is
            // nonzero. The loop stops once n reaches length, leaving i one past the byte that
            // reached it.
            for (; i < bytes.GetLength(0) && n < length; i++)
            {
                //  偶数位置，如0、2、4等，为UCS2编码中两个字节的第一个字节
                if (i % 2 == 0)
                {
                    n++;    //  在UCS2第一个字节时n加1
                }
                else
                {
                    //  当UCS2编码的第二个字节大于某个值时认为是汉字 
                    if (bytes[i] > 0)
                    {
                        n++;
                    }
                }
            }
            //  !!如果i是奇数，就不进行截取 
            if (i % 2 == 1)
            {
                // An odd i means the loop stopped right after a low byte. A nonzero high byte
                // marks a double-width character that would exceed the limit, so i steps back and
                // drops it; otherwise i steps forward to keep the whole character. For "ab中" with
                // length 3, i is 5, the high byte is nonzero, and the result is "ab". For "abc"
                // with length 2, i is 3, the high byte is 0, i becomes 4, and the result is "ab".
                if (bytes[i] > 0)
                    i = i - 1;
                else
                    i = i + 1;
            }

            // After the adjustment above i is always even, so the decode never splits a character.
            return Encoding.Unicode.GetString(bytes, 0, i);
        }

        /// <summary>
        /// Returns true when Convert.ToInt32 parses the text, which allows a leading sign and
        /// surrounding spaces. Letters, decimals and values beyond Int32 range fail, so the
        /// 11-digit code 12345678901 counts as non-numeric and becomes eight '1's instead of being
        /// cut to 8 characters.
        /// </summary>
        private bool IsNumber(string strValue)
        {
            bool ret = false;
            try
            {
                int num = Convert.ToInt32(strValue);
                ret = true;
            }
            catch { }

            return ret;
        }
    }

    /// <summary>
    /// Request body for the JSON call in COMMPos. JavaScriptSerializer writes each public field
    /// under its own name, and fields left unset are written as null.
    /// </summary>
    public class COMMPayIn
    {
        /// <summary>
        /// 交易类型
        /// </summary>
        public string type;
        /// <summary>
        /// 银联 04
        /// 工行 02
        /// 农行 01
        /// </summary>
        public string bankId;
        /// <summary>
        /// SALE             = 01; //消费交易
        /// REFUND           = 02; //退货交易
        /// BANKLOGON        = 03; //签到
        /// ETCTRANS         = 04; //ETC交易
        /// ONLYMEMBERSHIP   = 05; //会员卡功能
        /// ONLYGIFTCARD     = 06; //礼品卡 功能
        /// COUPONSALE       = 07; //好处宝交易
        /// COUPONCANCEL     = 08; //好处宝撤销
        /// PREAUTH          = 09; //预授权 代用 SALE接口
        /// QUERYBALANCE     = 10; //电子现金余额查询 Pos下行不会导致返掉，也会一笔交易
        /// ALIACCOUNT       = 11; //支付宝账号获取
        /// COUPONINQUIRE    = 12; //好处宝的信息查询
        /// LASTTRANS        = 13; //最近一笔交易查询
        /// COUPONCANCELINQ  = 14; //好处宝的信息查询
        /// REVPREAUTH       = 15; //冲正预授权
        /// REVCOMPPREAUTH   = 16; //冲正预授权完成
        /// </summary>
        public string transId;
        /// <summary>
        /// 交易金额(分)域，长度为12，右对齐左补0。
        /// 例如：交易金额为伍元整(￥ 5.00),报文此域应为＂000000000500
        /// </summary>
        public string amount;
        /// <summary>
        /// 原交易凭证号 6字节
        /// </summary>
        public string oldTrace;
        /// <summary>
        /// 原交易参考号 12字节
        /// </summary>
        public string oldRefNo;
        /// <summary>
        /// 二维码授权码 18字节
        /// </summary>
        public string authPayCode;
        /// <summary>
        /// 原交易支付码 60字节
        /// </summary>
        public string oldPayCodeNo;
        /// <summary>
        /// 商户订单号 36字节
        /// </summary>
        public string mchtOrderNo;
        /// <summary>
        /// 机构授权码 18字节
        /// </summary>
        public string orgAuthCode;
        /// <summary>
        /// 交易时间域 10字，按照月月日日时时分分秒秒方式显示，交易传送时可以不传此域，后台自域填充  
        /// </summary>
        public string transDate;
        /// <summary>
        /// 是否优先采用快捷消费方式，值为“N”时不走快捷消费，值为其他如“Y”“1”等为走快捷消费流程。
        /// </summary>
        public string isFastPreAuth;
    }
    /// <summary>
    /// Reply shape read from the JSON output. Keys are matched to these field names, and a key
    /// missing from the reply leaves its field null, which Pay checks for refNo and reason.
    /// </summary>
    public class COMMPayOut
    {
        /// <summary>
        /// 交易结果
        /// </summary>
        public string resultCode;
        /// <summary>
        /// 交易原因
        /// </summary>
        public string reason;
        /// <summary>
        /// 终端号
        /// </summary>
        public string terNo;
        /// <summary>
        /// 商户号
        /// </summary>
        public string merNo;
        /// <summary>
        /// 商户名称
        /// </summary>
        public string merName;
        /// <summary>
        /// 交易金额
        /// </summary>
        public string amount;
        /// <summary>
        /// 交易卡号
        /// </summary>
        public string cardNo;
        /// <summary>
        /// 卡发卡行
        /// </summary>
        public string cardIssue;
        /// <summary>
        /// 卡类型
        /// </summary>
        public string cardType;
        /// <summary>
        /// 交易凭证
        /// </summary>
        public string trace;
        /// <summary>
        /// 交易参考号
        /// </summary>
        public string refNo;
        /// <summary>
        /// 支付码
        /// 
        /// </summary>
        public string payCodeNo;
        /// <summary>
        /// 交易批次号
        /// </summary>
        public string batch;
        /// <summary>
        /// 余额查询返回余额
        /// </summary>
        public string balance;
        /// <summary>
        /// 授权码
        /// </summary>
        public string authCode;
        /// <summary>
        /// 交易状态
        /// </summary>
        public string status;
        /// <summary>
        /// 是否聚焦成功 Y 成功/ N 聚焦失败（Pos直连方式0支付码为聚焦失败）默认成功
        /// </summary>
        public string isFocus;
        /// <summary>
        /// 支付报文渠道
        /// </summary>
        public string payChannel;
        /// <summary>
        /// 支付报文支付类型
        /// </summary>
        public string payType;


    }

    /// <summary>
    /// Static payment path that sends a serialized COMMPayIn to BankTrans and parses the reply
    /// written into the same call's output buffer.
    /// </summary>
    public class COMMPos
    {
        private static bool ispaying = false;

        [DllImport(@"..\..\..\..\uretailurl\BlueComClient.dll", EntryPoint = "BankTrans")]
        private static extern int BankTrans(string input, StringBuilder output);

        /// <summary>
        /// 交通银行
        /// </summary>
        /// <param name="storeCode"></param>
        /// <param name="operatorCode"></param>
        /// <param name="oInfo"></param>
        /// <returns></returns>
        public static bool Pay(string storeCode, string operatorCode, ref COMMPosInfo oInfo)
        {
            // Success is decided by resultCode in the JSON reply, not by the integer BankTrans
            // returns, which is only logged.
            bool isSuccess = false;
            decimal tradeMoney = Math.Abs(oInfo.TradeMoney);
            // Produces the same 12-digit cents field as ABCPos, so 12.30 gives 000000001230.
            string tradeMoneyStr = Convert.ToInt32(tradeMoney * 100).ToString("000000000000");



            Random random = new Random();
            int pos = random.Next(100, 999);
            //商户号
            if (!IsNumber(storeCode))
                storeCode = new string('1', 8);
            else if (storeCode.Length > 8)
                storeCode = storeCode.Substring(0, 8);
            else if (storeCode.Length < 8)
                storeCode += new string(' ', 8 - storeCode.Length);
            //操作员号
            if (!IsNumber(operatorCode))
                operatorCode = new string('1', 8);
            else if (operatorCode.Length > 8)
                operatorCode = operatorCode.Substring(0, 8);
            else if (operatorCode.Length < 8)
                operatorCode += new string(' ', 8 - operatorCode.Length);
            //原交易参考号
            string originRefCode = oInfo.ReferenceCode;
            //原交易凭证号
            string originTraceCode = oInfo.VoucherCode;

            // type is fixed to 01 and bankId to 04. transId takes PosType unchanged, so the caller
            // must supply one of the two-digit codes listed on COMMPayIn.transId.
            COMMPayIn payinfo = new COMMPayIn();
            payinfo.type = "01";
            payinfo.bankId = "04";
            payinfo.transId = oInfo.PosType;
            payinfo.amount = tradeMoneyStr;
            // The reference code goes into oldTrace and the voucher code into oldRefNo. On success
            // the mapping is mirrored, with trace going to ReferenceCode and refNo to VoucherCode,
            // so a later call sends each value back under the key it came from.
            payinfo.oldTrace = originRefCode;
            payinfo.oldRefNo = originTraceCode;
            payinfo.transDate = oInfo.TradeDate;
            System.Web.Script.Serialization.JavaScriptSerializer jsonString = new System.Web.Script.Serialization.JavaScriptSerializer();
            string mymsg = jsonString.Serialize(payinfo);

            // The capacity sets the size of the buffer the library writes its reply into.
            StringBuilder stringBuilder = new StringBuilder(1024);//声明位接收数据的内存空间  
            try
            {
                Logger.WriteLine("调用交通银行支付接口，传入信息 " + mymsg.ToString());
                int ret = BankTrans(mymsg.ToString(), stringBuilder);
                string result1 = stringBuilder.ToString();
                
                Logger.WriteLine("接口返回信息: " + ret.ToString());
                Logger.WriteLine("接口返回信息: " + stringBuilder.ToString());
                COMMPayOut backMsg = new COMMPayOut();
                // Matches JSON keys to COMMPayOut fields by name. Text that is not valid JSON
                // throws, and the catch turns the exception into the message.
                object objs = jsonString.Deserialize(result1, backMsg.GetType());
                backMsg = (COMMPayOut)objs;
                if (backMsg.resultCode=="00")//交易成功
                {
                    isSuccess = true;
                    oInfo.Message = backMsg.reason;
                    // cardIssue goes through GetBankName, so a missing or unlisted issuer shows as
                    // UNKNOWN.
                    oInfo.BankName = GetBankName(backMsg.cardIssue);
                    oInfo.CreditCode = backMsg.cardNo;
                    oInfo.ReferenceCode = backMsg.trace;
                    // A reply without refNo stores an empty string rather than null in
                    // VoucherCode.
                    if (backMsg.refNo == null)
                    {
                        oInfo.VoucherCode = string.Empty;
                    }
                    else
                    {
                        oInfo.VoucherCode = backMsg.refNo;
                    }
                    // TradeDate is replaced with today's local date as eight digits, year then
                    // month then day.
                    oInfo.TradeDate = DateTime.Now.ToString("yyyyMMdd"); ;
                    Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VoucherCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferenceCode);
                }
                else//交易失败
                {
                    // A failed reply without a reason still yields a non-null message.
                    if (backMsg.reason == null)
                    {
                        oInfo.Message = "未知错误";
                    }
                    else
                    {
                        oInfo.Message = backMsg.reason;
                    }
                }
            }
            catch (Exception ex)
            {
                oInfo.Message = ex.Message;
            }

            return isSuccess;
        }
        /// <summary>
        /// 按字节截取字符串
        /// </summary>
        /// <returns></returns>
        private static string GBKSubstring(string s, int starIndex, int len)
        {
            byte[] bytes = Encoding.GetEncoding("GB2312").GetBytes(s.ToCharArray());
            return Encoding.Default.GetString(bytes, starIndex, len);
        }


        /// <summary>
        /// 根据代码获取银行名称
        /// </summary>
        /// <param name="bankCode"></param>
        /// <returns></returns>
        private static string GetBankName(string bankCode)
        {
            // Takes cardIssue from the JSON reply and returns UNKNOWN for null or unlisted codes.
            switch (bankCode)
            {
                case "0100":
                    return "邮政储汇";
                case "0102":
                    return "工商银行";
                case "0103":
                    return "农业银行";
                case "0104":
                    return "中国银行";
                case "0105":
                    return "建设银行";
                case "0301":
                    return "交通银行";
                case "0302":
                    return "中信银行";
                case "0303":
                    return "光大银行";
                case "0304":
                    return "华夏银行";
                case "0305":
                    return "民生银行";
                case "0306":
                    return "广发银行";
                case "0307":
                    return "深发银行";
                case "0308":
                    return "招商银行";
                case "0309":
                    return "兴业银行";
                case "0310":
                    return "浦发银行";
                case "0316":
                    return "浙商银行";
                case "0401":
                    return "上海银行";
                case "0402":
                    return "农信社";
                case "6501":
                    return "农商行";
                case "0403":
                    return "北京银行";
                case "0408":
                    return "宁波银行";
                case "6408":
                    return "宁波银行";
                case "0423":
                    return "杭州商行";
                case "0410":
                    return "平安银行";
                case "0424":
                    return "南京银行";
                case "0319":
                    return "花旗银行";
                case "0320":
                    return "东亚银行";
                case "0322":
                    return "渣打银行";
                case "0315":
                    return "上海银行";
                case "1401":
                    return "农商行";
                case "0VIS":
                    return "VISA";
                case "0MCC":
                    return "MASTER";
                case "0MAE":
                    return "MAESTRO";
                default:
                    return "UNKNOWN";
            }
        }

        /// <summary>
        /// Checks only the store and operator codes; every parse failure is swallowed and reported
        /// as false.
        /// </summary>
        private static bool IsNumber(string strValue)
        {
            bool ret = false;
            try
            {
                int num = Convert.ToInt32(strValue);
                ret = true;
            }
            catch { }

            return ret;
        }
    }


    /// <summary>
    /// Static payment path that sends one fixed-width request string to bankall and reads the reply
    /// by fixed positions.
    /// </summary>
    public class PingAnPos
    {
        private static bool ispaying = false;
        /// <summary>
        /// 平安统一接口
        /// </summary>
        /// <param name="input"></param>
        /// <param name="output"></param>
        /// <returns></returns>
        [DllImport("landi_lasterst\\posinf.dll", EntryPoint = "bankall")]
        private static extern int bankall(string input, StringBuilder output);

        /// <summary>
        /// 平安银行
        /// </summary>
        /// <param name="storeCode"></param>
        /// <param name="operatorCode"></param>
        /// <param name="oInfo"></param>
        /// <returns></returns>
        public static bool Pay(string storeCode, string operatorCode, ref PinganPosInfo oInfo)
        {
            // Success requires a reply longer than 130 characters that starts with 00. The integer
            // result of bankall is not kept.
            bool isSuccess = false;
            decimal tradeMoney = Math.Abs(oInfo.TradeMoney);
            // Uses the same 12-digit cents formatting as the other Pay methods.
            string tradeMoneyStr = Convert.ToInt32(tradeMoney * 100).ToString("000000000000");

            Random random = new Random();
            int pos = random.Next(100, 999);
            //商户号
            if (!IsNumber(storeCode))
                storeCode = new string('1', 8);
            else if (storeCode.Length > 8)
                storeCode = storeCode.Substring(0, 8);
            else if (storeCode.Length < 8)
                storeCode += new string(' ', 8 - storeCode.Length);
            //操作员号
            if (!IsNumber(operatorCode))
                operatorCode = new string('1', 8);
            else if (operatorCode.Length > 8)
                operatorCode = operatorCode.Substring(0, 8);
            else if (operatorCode.Length < 8)
                operatorCode += new string(' ', 8 - operatorCode.Length);
            //原交易参考号
            string originRefCode = oInfo.ReferenceCode;
            // The reference is fixed to 12 characters and the voucher to 6, matching the widths
            // the reply uses for these fields.
            if (originRefCode.Length > 12)
                originRefCode = originRefCode.Substring(0, 12);
            else if (originRefCode.Length < 12)
                originRefCode += new string(' ', 12 - originRefCode.Length);
            //原交易凭证号
            string originTraceCode = oInfo.VoucherCode;
            if (originTraceCode.Length > 6)
                originTraceCode = originTraceCode.Substring(0, 6);
            else if (originTraceCode.Length < 6)
                originTraceCode += new string(' ', 6 - originTraceCode.Length);
            // If PosType has 2 characters and TradeDate 8, QrCode starts after 1+8+8+2+12+8+12+6 =
            // 57 characters, followed by the three-digit pos and the memo.
            StringBuilder stringBuilder = new StringBuilder(189);
            stringBuilder.Append(" ");
            stringBuilder.Append(storeCode);
            stringBuilder.Append(operatorCode);
            stringBuilder.Append(oInfo.PosType);
            stringBuilder.Append(tradeMoneyStr);
            stringBuilder.Append(oInfo.TradeDate);
            stringBuilder.Append(originRefCode);
            stringBuilder.Append(originTraceCode);
            stringBuilder.Append(oInfo.QrCode);
            stringBuilder.Append(pos);
            stringBuilder.Append(oInfo.MemoInfo);

            string sssss = @"                 08000000000001                    000358134813287639912955                                                                                                                  ";

            Console.WriteLine(sssss.Length);
            // The capacity bounds how much of the reply the library can write.
            StringBuilder stringBuilder2 = new StringBuilder(187);//声明位接收数据的内存空间  
            try
            {
                Logger.WriteLine(stringBuilder.ToString());
                // Only the text in stringBuilder2 is used after this call.
                bankall(stringBuilder.ToString(), stringBuilder2);
                string result1 = stringBuilder2.ToString();
                Logger.WriteLine("Output:" + stringBuilder2.ToString());
                // A reply of 130 characters or fewer, including an empty buffer, is reported as an
                // unknown error; longer replies are cut at fixed character positions.
                if (result1.Length > 130)
                {
                    // Reads characters 0–1 as the result code, 2–5 as the issuer code, 6–25 as the
                    // card number, 26–31 as the voucher and 44–83 as the message. These Substring
                    // calls count characters, while the reference below counts bytes.
                    if (result1.Substring(0, 2) == "00")//交易成功
                    {
                        isSuccess = true;
                        oInfo.Message = result1.Substring(44, 40).Trim();
                        oInfo.BankName = GetBankName(result1.Substring(2, 4));
                        oInfo.CreditCode = result1.Substring(6, 20).Trim();
                        oInfo.VoucherCode = result1.Substring(26, 6);
                        int lenss = result1.Length;
                        oInfo.TradeDate = DateTime.Now.ToString("yyyyMMdd");
                        // The message before the reference may contain Chinese characters, which
                        // take two bytes each in GB2312, so the reference is taken at byte 123. A
                        // character offset of 123 would land one character too far for each such
                        // character.
                        oInfo.ReferenceCode = GBKSubstring(result1, 123, 12);

                        Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VoucherCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferenceCode);
                    }
                    else//交易失败
                    {
                        // A failed reply reports the trimmed message field from characters 44–83.
                        oInfo.Message = result1.Substring(44, 40).Trim();
                    }
                }
                else
                {
                    oInfo.Message = "未知错误";
                }
            }
            catch (Exception ex)
            {
                // Covers a missing library or entry point and replies too short for the fixed
                // positions.
                oInfo.Message = ex.Message;
            }

            return isSuccess;
        }
        /// <summary>
        /// 按字节截取字符串
        /// </summary>
        /// <returns></returns>
        private static string GBKSubstring(string s, int starIndex, int len)
        {
            // Used above to read the reference. Both offsets count GB2312 bytes, not characters.
            byte[] bytes = Encoding.GetEncoding("GB2312").GetBytes(s.ToCharArray());
            return Encoding.Default.GetString(bytes, starIndex, len);
        }


        /// <summary>
        /// 根据代码获取银行名称
        /// </summary>
        /// <param name="bankCode"></param>
        /// <returns></returns>
        private static string GetBankName(string bankCode)
        {
            // Receives characters 2–5 of the reply and returns UNKNOWN for codes not listed.
            switch (bankCode)
            {
                case "0100":
                    return "邮政储汇";
                case "0102":
                    return "工商银行";
                case "0103":
                    return "农业银行";
                case "0104":
                    return "中国银行";
                case "0105":
                    return "建设银行";
                case "0301":
                    return "交通银行";
                case "0302":
                    return "中信银行";
                case "0303":
                    return "光大银行";
                case "0304":
                    return "华夏银行";
                case "0305":
                    return "民生银行";
                case "0306":
                    return "广发银行";
                case "0307":
                    return "深发银行";
                case "0308":
                    return "招商银行";
                case "0309":
                    return "兴业银行";
                case "0310":
                    return "浦发银行";
                case "0316":
                    return "浙商银行";
                case "0401":
                    return "上海银行";
                case "0402":
                    return "农信社";
                case "6501":
                    return "农商行";
                case "0403":
                    return "北京银行";
                case "0408":
                    return "宁波银行";
                case "6408":
                    return "宁波银行";
                case "0423":
                    return "杭州商行";
                case "0410":
                    return "平安银行";
                case "0424":
                    return "南京银行";
                case "0319":
                    return "花旗银行";
                case "0320":
                    return "东亚银行";
                case "0322":
                    return "渣打银行";
                case "0315":
                    return "上海银行";
                case "1401":
                    return "农商行";
                case "0VIS":
                    return "VISA";
                case "0MCC":
                    return "MASTER";
                case "0MAE":
                    return "MAESTRO";
                default:
                    return "UNKNOWN";
            }
        }

        /// <summary>
        /// Applies Substring by characters and cutSubstring by display width to the same two fixed
        /// strings, keeping the results in locals.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            //208-212：交易金额
            //214-220：交易凭证号
            //220-232：系统参考号
            //232-238：批次号
            //238-
            string cmdResult = @"A1310100交易成功                                998   111111000000000040000062102310059770749张三                                    767660026212261001084812475271000010220180302143420012345143420414423632355      000088                                                   S1 ";
            string cmdResult2 = @"A1310100交易成功                                998   111111000000000010002003102310070110868样本贸易股份集团测试便利商行样本部      318090016212261001084812475271000010220180302142739012345142739400831636625      000061                                                   S1 ";
            string tradeMoneyres = cmdResult.Substring(200, 6);
            string tradeMoneyres2 = cmdResult2.Substring(200, 6);
            string voucher = cutSubstring(cmdResult, 220);
            string voucher2 = cutSubstring(cmdResult2, 220);
            voucher = voucher.Substring(voucher.Length - (6), 6);
            voucher2 = voucher2.Substring(voucher2.Length - (6), 6);
            string reference = cutSubstring(cmdResult, 202);
            string reference2 = cutSubstring(cmdResult2, 202);
            reference = reference.Substring(reference.Length - (12), 12);
            reference2 = reference2.Substring(reference2.Length - (12), 12);


        }

        /// <summary>
        /// Returns the longest prefix whose width is at most length, with a nonzero high UTF-16
        /// byte counting as double width. Empty input or a negative length gives an empty string.
        /// </summary>
        private static string cutSubstring(string str, int length)
        {
            if (string.IsNullOrEmpty(str) || length < 0)
            {
                return "";
            }
            byte[] bytes = Encoding.Unicode.GetBytes(str);
            int n = 0; //  表示当前的字节数 
            int i = 0; //  要截取的字节数
            for (; i < bytes.GetLength(0) && n < length; i++)
            {
                //  偶数位置，如0、2、4等，为UCS2编码中两个字节的第一个字节
                if (i % 2 == 0)
                {
                    n++;    //  在UCS2第一个字节时n加1
                }
                else
                {
                    //  当UCS2编码的第二个字节大于某个值时认为是汉字 
                    if (bytes[i] > 0)
                    {
                        n++;
                    }
                }
            }
            //  !!如果i是奇数，就不进行截取 
            if (i % 2 == 1)
            {
                if (bytes[i] > 0)
                    i = i - 1;
                else
                    i = i + 1;
            }

            return Encoding.Unicode.GetString(bytes, 0, i);
        }

        /// <summary>
        /// Same parsing rule as ABCPos.IsNumber: true only if Convert.ToInt32 succeeds.
        /// </summary>
        private static bool IsNumber(string strValue)
        {
            bool ret = false;
            try
            {
                int num = Convert.ToInt32(strValue);
                ret = true;
            }
            catch { }

            return ret;
        }


    }
}
namespace CSICBCDome
{
    //函数参数所用结构体

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct DXCINPUT_STRUCT
    {
        /// <summary>
        /// Sequential layout with Pack = 1 adds no padding, and ByValArray places each array
        /// inline. With the default ANSI character set each char is one byte, so the block is
        /// 2+12+6+6+50 = 76 bytes.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] TransType;      /* ＂01＂-售货＂03＂-退货＂00＂-签到 2字节的字符串 */

        /// <summary>
        /// Twelve characters, the same width as the zero-padded cents amount built in the Pay
        /// methods, such as 000000000500.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] TransAmount;   /* 交易金额，交易时必填 */
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] MisTraceNo;    /* 交易凭证  退货时必填 消费撤销时必填*/
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TraceNo;       /* 交易流水  退货时必填 消费撤销时必填*/
        /// <summary>
        /// Fifty characters of store name; the field is a fixed inline array, not a pointer.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 50)]
        public char[] StoreName;    /* 门店名称*/
    }
}
