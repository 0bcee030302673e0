/*
 * Pay packs a BankPosInfo into one fixed-width request, sends it through the native BankPosTrans
 * entry point and reads the reply back by character position into the same object. Fix and
 * FixNumber bring each field to its exact width, so every field starts at its fixed offset. Pay
 * returns true only for a reply longer than 64 characters that starts with "00"; in every other
 * case Message holds the reason.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using Print;

namespace BankPosInterface
{
    /// <summary>
    /// 银联商务POS：按定长报文调用终端接口 BankPosTrans，再按位置解析应答。
    /// 请求(81)：交易类型2 卡类型2 商户号8 操作员号8 金额(分)12 交易日期8 原参考号12 原凭证号6 付款码20 随机数3
    /// 应答：应答码2(00成功) 发卡行代码4 卡号20 凭证号6 参考号12 交易日期8 金额(分)12 返回信息40
    /// </summary>
    public class BankPos
    {
        /// <summary>
        /// 银联商务统一接口
        /// </summary>
        /// <param name="input">定长请求报文</param>
        /// <param name="output">定长应答报文</param>
        /// <returns></returns>
        [DllImport("BankPos.dll", EntryPoint = "BankPosTrans")]
        private static extern int BankPosTrans(string input, StringBuilder output);

        /// <summary>
        /// 银联商务POS支付
        /// </summary>
        /// <param name="oInfo"></param>
        /// <returns>true - 成功； false - 失败</returns>
        public static bool Pay(ref BankPosInfo oInfo)
        {
            bool isSuccess = false;
            // The sign is dropped and the amount is sent in cents as 12 digits, so 12.50 becomes
            // "000000001250". Convert.ToInt32 rounds a half cent to the even cent, and it throws
            // outside the try block when the amount exceeds int.MaxValue cents.
            decimal tradeMoney = Math.Abs(oInfo.TradeMoney);
            string tradeMoneyStr = Convert.ToInt32(tradeMoney * 100).ToString("000000000000");

            Random random = new Random();
            // Next(100, 999) yields 100 to 998, so this field is always three digits and the whole
            // request is 81 characters.
            int pos = random.Next(100, 999);

            StringBuilder stringBuilder = new StringBuilder(81);
            stringBuilder.Append(Fix(oInfo.BankPosType, 2));
            stringBuilder.Append(Fix(oInfo.Settling, 2));
            stringBuilder.Append(FixNumber(oInfo.StoreCode, 8));
            stringBuilder.Append(FixNumber(oInfo.OperatorCode, 8));
            stringBuilder.Append(tradeMoneyStr);
            stringBuilder.Append(Fix(oInfo.TradeDate, 8));
            stringBuilder.Append(Fix(oInfo.ReferenceCode, 12));
            stringBuilder.Append(Fix(oInfo.VoucherCode, 6));
            stringBuilder.Append(Fix(oInfo.WXPayCode, 20));
            stringBuilder.Append(pos);

            StringBuilder stringBuilder2 = new StringBuilder(256);//声明位接收数据的内存空间
            try
            {
                Logger.WriteLine(stringBuilder.ToString());
                BankPosTrans(stringBuilder.ToString(), stringBuilder2);
                string result1 = stringBuilder2.ToString();
                Logger.WriteLine("Output:" + result1);
                // Reply offsets are 0-1 for the code, 6-25 for the card number, 26-31 for the
                // voucher, 32-43 for the reference, 44-51 for the date and 64 onward for the
                // message; 2-5 and 52-63 are not read.
                if (result1.Length > 64)
                {
                    // This is set before the code check, so a refused transaction also carries the
                    // terminal's text.
                    oInfo.Message = result1.Substring(64).Trim();
                    if (result1.Substring(0, 2) == "00")//交易成功
                    {
                        isSuccess = true;
                        oInfo.CreditCode = result1.Substring(6, 20).Trim();
                        // These overwrite the request values in oInfo and are kept at full width,
                        // untrimmed.
                        oInfo.VoucherCode = result1.Substring(26, 6);
                        oInfo.ReferenceCode = result1.Substring(32, 12);
                        oInfo.TradeDate = result1.Substring(44, 8);
                        Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VoucherCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferenceCode);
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

            return isSuccess;
        }

        /// <summary>
        /// 截取或右补空格到定长
        /// </summary>
        private static string Fix(string value, int length)
        {
            value = value ?? string.Empty;
            // For example, Fix("AB", 4) gives "AB  ", Fix("ABCDEF", 4) gives "ABCD", and null
            // gives four spaces.
            return value.Length > length ? value.Substring(0, length) : value.PadRight(length);
        }

        /// <summary>
        /// 商户号、操作员号：非数字时用全1代替
        /// </summary>
        private static string FixNumber(string value, int length)
        {
            long num;
            // Anything long.TryParse rejects, including null or empty, becomes all 1s. A number is
            // padded with spaces, not zeros, so "12" gives "12      ".
            if (!long.TryParse(value, out num))
                return new string('1', length);
            return Fix(value, length);
        }
    }
}
