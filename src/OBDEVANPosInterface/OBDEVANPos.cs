/*
 * Sends a bank card, QR-code or prepaid-card payment to the POS terminal library and reports
 * whether it succeeded. Pay and VELTATIAPrePay follow one path. NewStruct sizes every char-array
 * field of the request and reply structs, and SetChars copies the OBDEVANPosInfo values in. The
 * native entry point is then called with both structs by reference, and ReadAnswer reads the reply
 * back into the same info object. A failure returns false with its reason in Message, whether the
 * terminal refused the transaction or an exception was thrown.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using CSICBCDome;
using Print;

namespace OBDEVANPosInterface
{
    /// <summary>
    /// 工银POS：把 OBDEVANPosInfo 填进定长结构体，调用终端接口，再从应答结构体读回。
    /// 银行卡/扫码交易用 INPUT_STRUCT/OUTPUT_STRUCT (MisPosTrans)，
    /// 稻香村预付卡用 DXCINPUT_STRUCT/DXCOUTPUT_STRUCT (DxcPosTrans)。应答码 "00" 为成功。
    /// </summary>
    public class OBDEVANPos
    {
        /// <summary>
        /// A missing MisPos.dll or entry point throws only when it is first called, inside the try
        /// blocks below.
        /// </summary>
        [DllImport("MisPos.dll", EntryPoint = "MisPosTrans")]
        private static extern int MisPosTrans(ref INPUT_STRUCT input, ref OUTPUT_STRUCT output);

        [DllImport("MisPos.dll", EntryPoint = "DxcPosTrans")]
        private static extern int DxcPosTrans(ref DXCINPUT_STRUCT input, ref DXCOUTPUT_STRUCT output);

        /// <summary>
        /// 银行卡、扫码交易
        /// </summary>
        /// <param name="oInfo"></param>
        /// <returns>true - 成功； false - 失败</returns>
        public static bool Pay(ref OBDEVANPosInfo oInfo)
        {
            bool isSuccess = false;
            // SetChars writes into existing arrays, so each field must already have its marshalled
            // length before the values are copied.
            INPUT_STRUCT misIn = NewStruct<INPUT_STRUCT>();
            OUTPUT_STRUCT misOut = NewStruct<OUTPUT_STRUCT>();
            SetChars(misIn.TransType, oInfo.TransType);
            // For example, 12.34 is sent as 000000001234.
            SetChars(misIn.TransAmount, ToFen(oInfo.TransAmount));
            SetChars(misIn.TransDate, oInfo.TradeDate);
            SetChars(misIn.MisTraceNo, oInfo.MisTraceNo);
            SetChars(misIn.ReferNo, oInfo.ReferNo);
            SetChars(misIn.MultiId, oInfo.MultiId);
            SetChars(misIn.TerminalId, oInfo.TerminalId);
            SetChars(misIn.QRCardNO, oInfo.QRCardNO);
            SetChars(misIn.QROrderNo, oInfo.QROrderNo);
            SetChars(misIn.BillInfo, oInfo.BillInfo);
            SetChars(misIn.platId, oInfo.PlatId);
            SetChars(misIn.operId, oInfo.OperId);
            try
            {
                Logger.WriteLine("工银POS交易类型：" + oInfo.TransType + ",金额：" + oInfo.TransAmount);
                MisPosTrans(ref misIn, ref misOut);
                isSuccess = ReadAnswer(ref oInfo, misOut.RspCode, misOut.RspMessage, misOut.TerminalTraceNo, misOut.TransDate, misOut.ReferNo, misOut.TerminalId);
                // The QR order number is taken only from an accepted reply; a refused one keeps
                // the value that was sent.
                if (isSuccess)
                {
                    oInfo.QROrderNo = GetString(misOut.QROrderNo);
                }
            }
            catch (Exception ex)
            {
                // Message holds the exception text, the other reply fields keep their request
                // values, and false is returned.
                oInfo.Message = ex.Message;
            }
            return isSuccess;
        }

        /// <summary>
        /// 稻香村预付卡交易
        /// </summary>
        /// <param name="oInfo"></param>
        /// <returns>true - 成功； false - 失败</returns>
        public static bool VELTATIAPrePay(ref OBDEVANPosInfo oInfo)
        {
            bool isSuccess = false;
            DXCINPUT_STRUCT dxcIn = NewStruct<DXCINPUT_STRUCT>();
            DXCOUTPUT_STRUCT dxcOut = NewStruct<DXCOUTPUT_STRUCT>();
            SetChars(dxcIn.TransType, oInfo.TransType);
            SetChars(dxcIn.TransAmount, ToFen(oInfo.TransAmount));
            SetChars(dxcIn.MisTraceNo, oInfo.MisTraceNo);
            // The reference number goes into TraceNo here; no date, terminal or QR values are
            // sent.
            SetChars(dxcIn.TraceNo, oInfo.ReferNo);
            try
            {
                Logger.WriteLine("稻香村卡交易类型：" + oInfo.TransType + ",金额：" + oInfo.TransAmount);
                DxcPosTrans(ref dxcIn, ref dxcOut);
                isSuccess = ReadAnswer(ref oInfo, dxcOut.RspCode, dxcOut.RspMessage, dxcOut.TerminalTraceNo, dxcOut.TransDate, dxcOut.ReferNo, dxcOut.TerminalId);
            }
            catch (Exception ex)
            {
                oInfo.Message = ex.Message;
            }
            return isSuccess;
        }

        /// <summary>
        /// 读取应答：应答码 "00" 为成功，带回流水号、交易日期、参考号和终端号
        /// </summary>
        private static bool ReadAnswer(ref OBDEVANPosInfo oInfo, char[] rspCode, char[] rspMessage, char[] traceNo, char[] transDate, char[] referNo, char[] terminalId)
        {
            // CreditCode is set before the check, so callers see the terminal's code even on
            // failure.
            oInfo.CreditCode = GetString(rspCode);
            oInfo.Message = GetString(rspMessage);
            if (oInfo.CreditCode != "00")//交易失败
            {
                // An empty reason is replaced, so a failed result always carries a message.
                if (oInfo.Message.Length == 0)
                {
                    oInfo.Message = "未知错误";
                }
                return false;
            }
            oInfo.VouchCode = GetString(traceNo);
            oInfo.TradeDate = GetString(transDate);
            oInfo.ReferNo = GetString(referNo);
            oInfo.TerminalId = GetString(terminalId);
            Logger.WriteLine("OutputDetail:交易凭证：" + oInfo.VouchCode + "交易日期：" + oInfo.TradeDate + "交易参考号：" + oInfo.ReferNo);
            return true;
        }

        /// <summary>
        /// 金额(元)转为12位的分
        /// </summary>
        private static string ToFen(decimal amount)
        {
            // Math.Abs sends a negative amount as positive. Convert.ToInt64 rounds half to even,
            // so 0.125 becomes 12 fen. The format pads to at least twelve digits and never
            // shortens.
            return Convert.ToInt64(Math.Abs(amount) * 100).ToString("000000000000");
        }

        /// <summary>
        /// 每个字段按 SizeConst 分配好数组，封送时长度必须一致
        /// </summary>
        private static T NewStruct<T>() where T : struct
        {
            // The struct is boxed so that each SetValue changes this single copy. Every public
            // field needs MarshalAs with SizeConst; otherwise marshalAs is null and this throws.
            object value = new T();
            foreach (FieldInfo field in typeof(T).GetFields())
            {
                MarshalAsAttribute marshalAs = (MarshalAsAttribute)Attribute.GetCustomAttribute(field, typeof(MarshalAsAttribute));
                field.SetValue(value, new char[marshalAs.SizeConst]);
            }
            return (T)value;
        }

        /// <summary>
        /// 字符串写入定长字段，超长截断，其余保持 '\0'
        /// </summary>
        private static void SetChars(char[] field, string value)
        {
            // For example, "00" in a four-char field gives '0','0','\0','\0'.
            if (value == null) return;
            value.CopyTo(0, field, 0, Math.Min(value.Length, field.Length));
        }

        /// <summary>
        /// 定长字段转字符串，去掉尾部的 '\0' 和空格
        /// </summary>
        private static string GetString(char[] field)
        {
            string value = new string(field);
            // Anything after the first '\0' is dropped, and Trim then clears spaces at both ends,
            // so " 00 \0AB" gives "00".
            int end = value.IndexOf('\0');
            return (end < 0 ? value : value.Substring(0, end)).Trim();
        }
    }
}
