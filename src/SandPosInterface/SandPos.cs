/*
 * Sends one payment request to a card terminal through the native card_trans call and reads its
 * fixed-layout reply. Pay pads or cuts the store, operator and trade codes to six characters and
 * formats the amount as twelve digits in cents. It joins these after an "A0" prefix and writes the
 * reply fields back into the caller's SandPosInfo. A static flag claimed with Interlocked lets
 * only one call reach the terminal at a time. Reply fields are found with cutSubstring, which
 * counts characters above U+00FF as two positions.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using Print;

namespace SandPosInterface
{
    public class SandPos
    {
        #region 函数

        /// <summary>
        /// 函数说明　　测试函数
        /// </summary>
        /// <param name="com">串口号，从1开始</param>
        /// <param name="upData">机打小票</param>
        /// <param name="downData">机打小票</param>
        /// <returns>执行结果(不代表交易结果)：
        ///返回SANDPOS_SUCC  功能请求处理成功 其余请查看 Common.h</returns>
        [DllImport("..\\..\\..\\..\\uretailurl\\LibSand.dll", EntryPoint = "card_trans")]
        static extern int card_trans(Int32 com, string upData, StringBuilder downData);

        #endregion

        #region 委托

        /// <summary>
        /// 支付
        /// </summary>
        /// <param name="com"></param>
        /// <param name="upData"></param>
        /// <param name="downData"></param>
        /// <returns></returns>
        public delegate Int32 Card_trans(Int32 com, string upData, StringBuilder downData);

        #endregion

        /// <summary>
        /// 同一时间只能执行一次支付
        /// </summary>
        private static int ispaying = 0;
        /// <summary>
        /// 呼叫卡机付款接口
        /// </summary>
        /// <param name="oInfo"></param>
        /// <returns>true - 成功； false - 失败</returns>
        public static bool Pay(ref SandPosInfo oInfo)
        {
            while (ispaying != 0)
            {
                System.Threading.Thread.Sleep(1000);
            }
            bool blnResult = false;
            // The sign is dropped, then the amount goes out in cents as twelve digits, e.g. 12.34
            // becomes 000000001234; Convert.ToInt32 throws above the int range.
            decimal dToPayAmt = Math.Abs(oInfo.TradeMoney);

            //将要支付的金额的小数点去掉，例如要支付的金额为0.01元,则传入该方法的值应为1：
            string sPayValue = Convert.ToInt32(dToPayAmt * 100).ToString("000000000000");

            Random rd = new Random();
            var iRdNum = rd.Next(100, 999);

            // A code that IsNumber rejects becomes "111111"; numeric ones are cut or right-padded
            // with spaces to six, e.g. "1234567" gives "123456" and "42" gives "42    ". The
            // operator code follows the same rule.
            if (!IsNumber(oInfo.storeCode))
            {
                oInfo.storeCode = new string('1', 6);
            }
            else if (oInfo.storeCode.Length > 6)
            {
                oInfo.storeCode = oInfo.storeCode.Substring(0, 6);
            }
            else if (oInfo.storeCode.Length < 6)
            {
                oInfo.storeCode = oInfo.storeCode + new string(' ', 6 - oInfo.storeCode.Length);
            }
            if (!IsNumber(oInfo.operatorCode))
            {
                oInfo.operatorCode = new string('1', 6);
            }
            else if (oInfo.operatorCode.Length > 6)
            {
                oInfo.operatorCode = oInfo.operatorCode.Substring(0, 6);
            }
            else if (oInfo.operatorCode.Length < 6)
            {
                oInfo.operatorCode = oInfo.operatorCode + new string(' ', 6 - oInfo.operatorCode.Length);
            }

            // Keeps the last six characters of TradeCode; a shorter value throws before the flag
            // is claimed.
            oInfo.TradeCode = oInfo.TradeCode.Substring(oInfo.TradeCode.Length - 6, 6);

            //以下为与卡机通讯的三个参数(不支持多线程，需要产生一个一致的卡机与软件通讯线程):
            //1，调用库函数的参数(串口号)，例如，软件COM1，则值写为1:
            StringBuilder sbData = new StringBuilder(11 + 550);
            // Request layout after "A0": transaction type, pay type, store code (6), operator code
            // (6), amount (12), trade code (6), then voucher, reference and trade date as given.
            sbData.Append("A0");
            sbData.Append(oInfo.SandTransType);
            sbData.Append(oInfo.SandPayType);

            sbData.Append(oInfo.storeCode); //商户号,6个字节,应全数字字符
            sbData.Append(oInfo.operatorCode); //操作员号,6个字节,应全数字字符
            sbData.Append(sPayValue); //支付金额
            sbData.Append(oInfo.TradeCode); //如为POS 流水号，须为6个字节，必须全数字字符
            sbData.Append(oInfo.VoucherCode); //如为账单号，须为6个字节，必须全数字字符
            sbData.Append(oInfo.ReferenceCode);//如为参考号，须为12个字节，必须全数字字符
            sbData.Append(oInfo.TradeDate);//需与发生交易日期吻合

            StringBuilder sbRecvData = new StringBuilder(324 + 323);

            // CompareExchange turns the flag from 0 to 1 atomically, so only one thread proceeds
            // to card_trans; the rest sleep a second and try again.
            while (System.Threading.Interlocked.CompareExchange(ref ispaying, 1, 0) != 0)
            {
                System.Threading.Thread.Sleep(1000);
            }
            try
            {
                int nResult;

                nResult = card_trans(oInfo.COM, sbData.ToString(), sbRecvData);
                var result = sbRecvData.ToString();
                // Replies of 130 characters or fewer get a fixed unknown-error message; longer
                // ones hold a status at offsets 6–7, "00" meaning success, and offsets 8–27 become
                // Message either way.
                if (result.Length > 130)
                {
                    if (result.Substring(6, 2) == "00")
                    {
                        blnResult = true;

                        oInfo.Message = result.Substring(8, 20).Trim();

                        // With an all-single-width reply the voucher is characters 214–219 and the
                        // reference characters 190–201, the six and twelve ending at widths 220
                        // and 202; each earlier wide character shifts these windows one character
                        // left.
                        string _voucherCode = cutSubstring(result, 220);
                        oInfo.VoucherCode = _voucherCode.Substring(_voucherCode.Length - 6, 6);

                        int totalLen = result.Length;

                        string _tradeDate = DateTime.Now.ToString("MMdd");
                        oInfo.TradeDate = _tradeDate;

                        string _referenceCode = cutSubstring(result, 202);
                        oInfo.ReferenceCode = _referenceCode.Substring(_referenceCode.Length - 12, 12);
                    }
                    else
                    {
                        oInfo.Message = result.Substring(8, 20).Trim();
                    }
                }
                else
                {
                    oInfo.Message = "未知错误";
                }
            }
            catch (Exception ex)
            {
                oInfo.Message = ex.Message;
            }
            // Cleared after the try/catch, which catches every Exception, so the flag is freed on
            // failure as well.
            ispaying = 0;
            return blnResult;
        }

        /// <summary>
        /// Applies a plain Substring at offset 200 and the cutSubstring-based extraction from Pay
        /// to two sample replies so their results can be compared; results stay in locals.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            string result = "A1310100交易成功                                998   111111000000000040000062102310059770749示例                                    767660026212261001084812475271000010220180302143420012345143420414423632355      000088                                                   S1 ";
            string result1 = "A1310100交易成功                                998   111111000000000010002003102310070110868某某市示例商贸有限公司示例超市一店      318090016212261001084812475271000010220180302142739012345142739400831636625      000061                                                   S1 ";
            string _voucherCode = result.Substring(200, 6);
            string _voucherCode1 = result1.Substring(200, 6);

            string _voucherCode2 = cutSubstring(result, 220);
            string _voucherCode3 = cutSubstring(result1, 220);

            string _voucherCode4 = _voucherCode2.Substring(_voucherCode2.Length - 6, 6);
            string _voucherCode5 = _voucherCode3.Substring(_voucherCode3.Length - 6, 6);

            string _referenceCode = cutSubstring(result, 202);
            string _referenceCode2 = cutSubstring(result1, 202);

            string _referenceCode3 = _referenceCode.Substring(_referenceCode.Length - 12, 12);
            string _referenceCode4 = _referenceCode2.Substring(_referenceCode2.Length - 12, 12);
        }

        /// <summary>
        /// 从一个字符串右边截取指定字节数的长度，字母占一个字节，汉字占两个字节，多余的字符进行四舍五入
        /// </summary>
        /// <param name="str"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        private static string cutSubstring(string str, int length)
        {
            // Returns the leading part of str up to a width of length, counting a character as one
            // when its high byte is zero and as two otherwise; null, empty or negative length
            // gives "".
            if (string.IsNullOrEmpty(str) || length < 0)
            {
                return "";
            }

            byte[] bytes = System.Text.Encoding.Unicode.GetBytes(str);

            int n = 0; // 表示当前的字节数
            int i = 0; // 要截取的字节数

            // Even indexes are a character's low byte and always add one; odd indexes are its high
            // byte and add one more when nonzero. The loop stops once the count reaches length.
            for (; i < bytes.GetLength(0) && n < length; i++)
            {
                // 偶数位置，如0、2、4等，为UCS2编码中两个字节的第一个字节
                if (i % 2 == 0)
                {
                    n++;
                    // 在UCS2第一个字节时n加1
                }
                else
                {
                    // 当UCS2编码的第二个字节大于0时，该UCS2字符为汉字，一个汉字算两个字节
                    if (bytes[i] > 0)
                    {
                        // Example: "中a" with length 1 stops at i = 1 on the nonzero high byte of
                        // 中, so i drops to 0 and "" returns; "ab" with length 1 stops at i = 1 on
                        // a zero byte, so i becomes 2 and "a" is kept.
                        n++;
                    }
                }
            }

            // 如果i为奇数时，处理成偶数
            if (i % 2 == 1)
            {
                // 该UCS2字符是汉字时，去掉这个截一半的汉字
                if (bytes[i] > 0)
                    i = i - 1;
                // 该UCS2字符是字母或数字，则保留该字符
                else
                    i = i + 1;
            }
            // 最终返回被截取的字符串，从第1个字符开始，到i长度
            return System.Text.Encoding.Unicode.GetString(bytes, 0, i);
        }

        /// <summary>
        /// 判断是否为数值
        /// </summary>
        /// <param name="strValue"></param>
        /// <returns></returns>
        private static bool IsNumber(String strValue)
        {
            // Convert.ToInt32 returns 0 for a null string, so null counts as a number here; text
            // that is not an integer, or lies outside the int range, throws and yields false.
            Boolean isValue = false;
            try
            {
                int i = Convert.ToInt32(strValue);
                isValue = true;
            }
            catch (Exception)
            {
            }
            return isValue;
        }
    }
}
