/*
 * Runs a sale or void on a card terminal through the EFT payment API and copies the terminal's
 * reply into the caller's info object. Pay reads a two-digit TransType from 00 to 11 and picks a
 * payment channel string and an operation from it. It then calls Sale or Void, and on an
 * "Approved" status fills trade date, merchant, terminal, amount, voucher and bank/reference
 * numbers; card transactions get the last two through handleOrderPayResult. Any other status, or a
 * refund or unknown code, leaves a user message and a false result.
 */
using PaymentAPI;
using Print;
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;

namespace NorbeLix
{
    public class TalvevoOBDEVANPos
    {
        /// <summary>
        /// oInfo is both input and output: it supplies TransType, TransAmount and VouchCode and
        /// receives Message and the reply fields. Returns true only for an "Approved" STATUS.
        /// </summary>
        public static bool Pay(ref TalvevoOBDEVANPosInfo oInfo)
        {
            PaymentAPI.ECR_RESPONSE oResponse = new ECR_RESPONSE();
            PaymentAPI.ECR_SUMMARY oSummary = new ECR_SUMMARY();
            EFT_Payment.Payment_API oPayment_API = new EFT_Payment.Payment_API();
            Dictionary<string, string> dict = new Dictionary<string, string>();
            // Maps terminal STATUS values to the failure text shown to the user; a status missing
            // from this table falls back to a generic text further down.
            dict.Add("Declined", "交易被POS拒絕，原因請查看POS");
            dict.Add("Cancelled", "用戶取消");
            dict.Add("CommError", "通信錯誤");
            dict.Add("Rejected", "交易被拒絕，原因請查看POS");
            dict.Add("NotSupported", "不支持");
            dict.Add("Timeout", "超時");
            dict.Add("AlreadyVoided", "事務已作廢，請重新操作");
            dict.Add("COM TEST TIMEOUT", "請檢查串口是否連接正常");


            bool blnResult = false;
            // This conversion runs before the try block, so a null or non-numeric TransAmount
            // throws out of Pay instead of becoming a Message.
            double dAmount = (double)Convert.ChangeType(oInfo.TransAmount, typeof(double));
            double dTipAmount = 0;

            // 目前POS支持付款方式:
            // ICBCPAY=工行银联卡, 
            // WECHAT=微信, 
            // ALIPAY=支付宝, 
            // UPOP=银联云闪付,
            // ICBCEPAY=工行e支付

            string sPaymentType = "ICBCPAY";
            // VouchCode is passed as the original trace when voiding, so for a void the caller
            // must put the trace number of the sale being reversed here.
            string sTrace = oInfo.VouchCode;
            string sBankNo = oInfo.BankNo;
            string sReferNo = oInfo.ReferNo;
            string sOrigTrace = oInfo.BankNo;
            string sOrigRefer = oInfo.ReferNo;
            //指出在发送话给工行终端时需要做的事物类型
            string tranType = oInfo.TransType;
            Logger.WriteLine("交易类型：" + tranType + ",判断：" + tranType.Equals("02").ToString());
            // Codes come in groups of three: 03–05 select WECHAT, 06–08 ALIPAY, 09–11 ICBCEPAY,
            // and every other code keeps the card default. The position inside a group then picks
            // the operation below, so 07 means ALIPAY with Void and 00 means card Sale.
            if (tranType.Equals("03") || tranType.Equals("04") || tranType.Equals("05"))
            {
                //03-微信扫码交易 04-微信扫码撤销 05-微信扫码退款
                sPaymentType = "WECHAT";
            }
            else if (tranType.Equals("06") || tranType.Equals("07") || tranType.Equals("08"))
            {
                //06-支付宝扫码交易 07-支付宝扫码撤销 08-支付宝扫码退款
                sPaymentType = "ALIPAY";
            }
            else if (tranType.Equals("09") || tranType.Equals("10") || tranType.Equals("11"))
            {
                //09-e支付银行卡扫码交易 10-e支付扫码撤销 11-e支付扫码退款
                sPaymentType = "ICBCEPAY";
            }
            else
            {
                //00-刷银联卡交易 01-银联卡撤销交易 02-银联卡退款交易
            }
            //12位以内唯一订单号
            string sECRRef = DateTime.Now.ToString("yyMMddHHmmss");

            // The ECR reference built just above is the local time as yyMMddHHmmss, always twelve
            // digits, so two requests in the same second share one reference.
            try
            {
                Logger.WriteLine("payment_type:" + sPaymentType + ",ecr_ref:" + sECRRef + ",amount:" + dAmount + ",tipAmount:" + dTipAmount + ",trace:" + sTrace);
                // Only the first code of a group (00, 03, 06, 09) calls Sale, with tip fixed at
                // zero; the second (01, 04, 07, 10) calls Void with VouchCode as the trace to
                // reverse.
                if (tranType.Equals("00") || tranType.Equals("03") || tranType.Equals("06") || tranType.Equals("09"))
                {
                    //销售
                    //(string payment_type, string ecr_ref, double amount, double tipAmount, ref PaymentAPI.ECR_RESPONSE response)
                    oPayment_API.Sale(sPaymentType, sECRRef, dAmount, dTipAmount, ref oResponse);
                }
                else if (tranType.Equals("01") || tranType.Equals("04") || tranType.Equals("07") || tranType.Equals("10"))
                {
                    //撤销
                    //(string payment_type, string ecr_ref, string original_trace, ref PaymentAPI.ECR_RESPONSE response)
                    oPayment_API.Void(sPaymentType, sECRRef, sTrace, ref oResponse);
                }
                else if (tranType.Equals("02") || tranType.Equals("05") || tranType.Equals("08") || tranType.Equals("11"))
                {
                    //退货
                    oInfo.Message = "当前不能隔天退货！";
                    // Refund codes 02, 05, 08 and 11 make no terminal call; because Message is now
                    // set, a non-approved status below keeps this text instead of building a
                    // status message.
                    blnResult = false;
                }
                else
                {
                    oInfo.Message = "交易类型不正确！";
                    blnResult = false;
                }
                // A null STATUS becomes an empty string, which keeps the dictionary lookup below
                // from receiving a null key, since ContainsKey throws on null.
                string strResult = oResponse.STATUS == null ? "" : oResponse.STATUS;
                //处理结果响应
                string status = oResponse.STATUS;


                Logger.WriteLine("调用POS返回所有信息：" + Newtonsoft.Json.JsonConvert.SerializeObject(oResponse));

                if (strResult == "Approved")
                {
                    //响应结果
                    blnResult = true;

                    //响应时间 DATE: 交易日期8字节。GMTDATE
                    //分隔符为半角的“-” e.g. 2010-12-30

                    //TIME: 交易时间6字节
                    //  时： 00 – 23     分： 00 – 59    秒： 00 – 59
                    string _tradeDate = oResponse.DATE + " " + oResponse.TIME;
                    oInfo.TradeDate = _tradeDate;

                    //商户号String[20],类型,很多银联pos只有标识信息较长的终端号后十二位
                    string _merchantID = oResponse.MERCHANTID;
                    _merchantID = _merchantID.Trim();
                    oInfo.MerchantID = _merchantID;

                    //String[20],类型,很多银联pos只有标识信息较长的终端号后八位
                    string _terminalId = oResponse.TERMINALID;
                    _terminalId = _terminalId.Trim();
                    oInfo.TerminalId = _terminalId;

                    //交易金额指交易的金額，以“ ***.** “表示
                    string _transAmount = oResponse.AMT;
                    oInfo.TransAmount = _transAmount;

                    //小票上的账单号  OUR REF/STAN : 6位POS流水号
                    string _vouchCode = oResponse.TRACE;
                    // The terminal trace replaces VouchCode, which is the value a later void of
                    // this sale must pass back in.
                    oInfo.VouchCode = _vouchCode;

                    //如果是微信和支付宝付款方式接收String[30]：
                    //微信与支付宝付款方式返回的商户单号:
                    //AuthCode,交易授权代码，消费时打印在小票上 ，e支付付款方式无该项的返回
                    //如果为微信和支付宝付款方式accountNo,商户单号和referNo,授权号

                    if (tranType.Equals("03") || tranType.Equals("04") || tranType.Equals("05") || tranType.Equals("06") || tranType.Equals("07") || tranType.Equals("08") || tranType.Equals("09") || tranType.Equals("10") || tranType.Equals("11"))
                    {
                        // QR channels (codes 03–11) store the trimmed ORDERNUM in BankNo and
                        // REFNUM in ReferNo; card codes take PAN and APPCODE through
                        // handleOrderPayResult instead.
                        string _accountNo = oResponse.ORDERNUM;
                        _accountNo = _accountNo.Trim();
                        oInfo.BankNo = _accountNo;

                        string _referNo = oResponse.REFNUM;
                        _referNo = _referNo.Trim();
                        oInfo.ReferNo = _referNo;
                    }
                    else
                    {
                        handleOrderPayResult(ref oResponse, ref oInfo);
                    }
                    Logger.WriteLine("工银澳门POS，交易账单号：" + oInfo.VouchCode + ",交易日期：" + oInfo.TradeDate + ",商户单号/授权号：" + oInfo.ReferNo);
                }
                else
                {
                    // isOther stays false, so this branch always returns false and builds a status
                    // message only when no earlier step already set Message.
                    bool isOther = false;
                    if (!isOther && oInfo.Message.Length == 0)
                    {
                        string value = "";

                        // For example STATUS "Timeout" yields Code= Timeout with its mapped text,
                        // while an empty status from a null STATUS is not in the table and gets
                        // the generic text.
                        if (dict.ContainsKey(strResult))
                        {
                            value = dict[strResult];
                        }
                        else
                        {
                            value = "原因請查看pos";
                        }
                        string msg = "交易结果：交易失败...Code= " + strResult + " ,Msg=" + value;
                        oInfo.Message = msg;
                    }
                    blnResult = isOther;
                }
            }
            catch (Exception ex)
            {
                // Exceptions from the terminal call or from trimming a null reply field end here;
                // the return value is whatever blnResult held when the exception was thrown.
                oInfo.Message = ex.Message;
                //返回错误信息
                Logger.WriteLine("调用工行接口失败！" + ex.ToString());
            }
            return blnResult;
        }


        /// <summary>
        /// 补充指定数目个空格
        /// </summary>
        /// <param name="input"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static StringBuilder fillBlank(StringBuilder input, int length)
        {
            // Appends length spaces to the same builder and returns it for chaining; a negative
            // length makes Append throw ArgumentOutOfRangeException.
            input.Append(' ', length);
            return input;
        }

        #region 处理支付的回调信息
        /// <summary>
        /// Stores the card PAN as BankNo and APPCODE as ReferNo without trimming, unlike the QR
        /// path in Pay.
        /// </summary>
        public static void handleOrderPayResult(ref PaymentAPI.ECR_RESPONSE response, ref TalvevoOBDEVANPosInfo oInfo)
        {
            string _accountNo = response.PAN;
            oInfo.BankNo = _accountNo;

            string _referNo = response.APPCODE;
            oInfo.ReferNo = _referNo;
        }
        #endregion

        /// <summary>
        /// Gives every char-array field of both ZallaTra structs a new zero-filled array of its
        /// fixed width, for example 200 for DCCMSG and 1 for SIGNATURE; passing by ref lets the
        /// caller's variables receive them.
        /// </summary>
        private static void MemsetStruct(ref ZallaTra.ECR_SUMMARY misIn, ref ZallaTra.ECR_RESPONSE misOut)
        {
            misIn.CMD = new char[30];
            misIn.TYPE = new char[20];
            misIn.STATUS = new char[40];
            misIn.TERMINALID = new char[15];
            misIn.MERCHANTID = new char[12];
            misIn.SALECNT = new char[12];
            misIn.SALEAMT = new char[19];
            misIn.REFUNDCNT = new char[12];
            misIn.REFUNDAMT = new char[19];
            misIn.INSTALLMENTCNT = new char[12];
            misIn.INSTALLMENTAMT = new char[19];

            misOut.CMD = new char[30];
            misOut.TYPE = new char[20];
            misOut.CARD = new char[40];
            misOut.STATUS = new char[40];
            misOut.RESP = new char[2];
            misOut.TRACE = new char[6];
            misOut.DATE = new char[8];
            misOut.TIME = new char[6];
            misOut.APPCODE = new char[6];
            misOut.PAN = new char[19];
            misOut.EXPDATE = new char[4];
            misOut.AMT = new char[12];
            misOut.TIPS = new char[10];
            misOut.ENTRYMODE = new char[1];
            misOut.TERMINALID = new char[15];
            misOut.MERCHANTID = new char[12];
            misOut.CARDHOLDERNAME = new char[30];
            misOut.BATCHNO = new char[6];
            misOut.REFNUM = new char[8];
            misOut.ECRREF = new char[16];
            misOut.APP = new char[15];
            misOut.AID = new char[14];
            misOut.TC = new char[16];
            misOut.CURRCODE = new char[5];
            misOut.FXRATE = new char[8];
            misOut.FOREIGNAMT = new char[12];
            misOut.DCCMSG = new char[200];
            misOut.TENDER = new char[40];
            misOut.ORDERNUM = new char[32];
            misOut.PERIODNO = new char[2];
            misOut.FIRSTPAYAMOUNT = new char[12];
            misOut.FEE = new char[12];
            misOut.ORIGINALAUTHCODE = new char[6];
            misOut.DCCCURRENCYNAME = new char[5];
            misOut.DCCTOTALAMOUNT = new char[12];
            misOut.DCCTIPAMOUNT = new char[12];
            misOut.TVR = new char[10];
            misOut.TSI = new char[4];
            misOut.ATC = new char[4];
            misOut.SIGNATURE = new char[1];
            misOut.INTEGRALNO = new char[17];
            misOut.INTEGRALREBATE = new char[17];
            misOut.INTEGRALSELPAY = new char[17];
            misOut.INTEGRALBALANCE = new char[17];
            misOut.TRANSACTIONTYPE = new char[30];
            misOut.DCCMARKUP = new char[5];
            misOut.ORIGINALREFNUM = new char[8];
            misOut.CARDORGTRACE = new char[15];
            misOut.PANSEQUENCENUM = new char[3];
        }

        /// <summary>
        /// Copies every character in order, including any '\0' padding, so a buffer sized by
        /// MemsetStruct yields a string of its full width.
        /// </summary>
        private static string CharArrayToString(char[] value)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char item in value)
            {
                sb.Append(item);
            }
            return sb.ToString();

        }
    }
}
