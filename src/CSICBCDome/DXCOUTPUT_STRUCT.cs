/*
 * Declares the record the terminal library fills in to report a finished transaction, including
 * card number, amount, date and time, response code, terminal and merchant identifiers, and text
 * messages. Every field is a fixed-width char array, so the native side reads and writes the
 * record by position. Each field comes back at its full declared width, and unused trailing
 * characters must be trimmed when turning it into a string.
 */
namespace CSICBCDome
{
    //交易结果信息
    public struct DXCOUTPUT_STRUCT
    {
        /// <summary>
        /// No StructLayout attribute is given, so the C# defaults apply: sequential layout with the
        /// ANSI character set. Every field is an array of one-byte chars, so no padding falls
        /// between fields and the record spans 580 bytes. Its widths differ from OUTPUT_STRUCT
        /// (TerminalId 8 against 15, MerchantId 15 against 12, ReferNo 12 against 8), so the two
        /// records cannot be read through one another.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] TransType;//交易类别
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] CardNo;//卡号
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] Amount;//交易金额
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TransTime;//交易时间
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] TransDate;//交易日期
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] ExpDate;//卡有效期
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] ReferNo;//交易参考号
        /// <summary>
        /// RspCode starts at byte 63 (2+19+12+6+8+4+12) and holds two characters.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] RspCode;//交易响应码
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] TerminalId;//终端号
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] MerchantId;//商户号
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] MerchantNameChs;//商户名（中文）
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TerminalTraceNo;//终端流水号
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TerminalBatchNo;//批次号
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] TransName;//交易名称
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] CardType;//卡类型（借、贷记卡）
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 100)]
        public char[] RspMessage;//响应中文信息
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 300)]
        public char[] Remark;//备注，交易结果信息输出的是数据格式存放
    }
}
