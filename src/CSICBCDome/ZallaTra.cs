/*
 * Defines the request the point-of-sale program hands to the terminal library and the result
 * record the library fills in reply. Together they cover card sales, refunds, pre-authorisation
 * completion, instalment and QR-code payments. Both records use Pack = 1 and contain only
 * fixed-width char arrays, so each field sits at a byte offset set by declaration order and
 * SizeConst. The caller allocates every array at its declared width and fills the request.
 * Afterwards it reads the output field by field, trimming the unused tail of each.
 */
using System.Runtime.InteropServices;

namespace CSICBCDome
{
    //所有参数都需用char[]类型来声明，以便PInvoke时参数长度可变
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct INPUT_STRUCT
    {
        /// <summary>
        /// The request spans 1475 bytes with one-byte ANSI chars. A field left as a freshly
        /// allocated new char[n] is all '\0', which is the zero value that the ReferNo and AuthNo
        /// comments ask for in transactions that do not use those fields.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] TransType;//外部固定传"OL"
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] FuncID;//功能ID，未使用
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] TransAmount;//金额 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] TipAmount;//小费
        /// <summary>
        /// A YYYYMMDD date uses all eight characters, leaving no room for a terminating '\0'.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] TransDate;//交易日期，格式：YYYYMMDD
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] MisTraceNo;//中间件流水号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] CardNo;//卡号，当CardNo=”1”时表示进行取卡号方式（磁条，芯片，非接触）消费
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] ExpDate;//卡有效期
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 37)]
        public char[] Track2;//二磁道磁道，保留域，作用与卡号一样
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 104)]
        public char[] Track3;//三磁道,保留域，作用与卡号一样
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] ReferNo;//系统参考号，用于退货、冲正及预授权完成交易时，其它交易中本域值为0x00
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] AuthNo;//授权号，用于预授权完成(请求)交易时，其它交易中本域值为0x00
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] MultiId;//多商户号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] TerminalId;//终端号
        /// <summary>
        /// Two characters limit the instalment count to at most 99.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] InstallmentTimes;//分期的期数，只在分期交易的时候有效，不在各个配置文表中读取，所有必须输入
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
        public char[] PreInput;//保留域
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
        public char[] AddDatas;
        /// <summary>
        /// QRCardNO and QROrderNo sit at offsets 763 and 813, after the two 256-character blocks.
        /// Resizing PreInput or AddDatas would move both of them.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 50)]
        public char[] QRCardNO;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 50)]
        public char[] QROrderNo;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 512)]
        public char[] PrnFeatureData;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 60)]
        public char[] BillInfo;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] platId;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] operId;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct OUTPUT_STRUCT
    {
        /// <summary>
        /// The result record spans 2441 bytes. RspCode starts at offset 218
        /// (2+19+12+12+6+8+4+37+104+8+6), which is the place to look when inspecting a raw buffer.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] TransType;//交易类型 外部固定传"OL"
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] CardNo;//卡号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] Amount;//交易金额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] TipAmount;//小费金额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TransTime;//交易时间，格式：hhmmss
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] TransDate;//交易日期，格式：YYYYMMDD
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] ExpDate;//卡有效期
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 37)]
        public char[] Track2;//二磁道数据
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 104)]
        public char[] Track3;//三磁道数据
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] ReferNo;//系统参考号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst =6)]
        public char[] AuthNo;//授权号/凭证号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] RspCode;//响应码
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] TerminalId;//终端号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] MerchantId;//商户号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] YLMerchantId;//银联商户号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] InstallmentTimes;//分期期数
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
        public char[] TCData;//伪TC相关数据 预留
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 50)]
        public char[] MerchantNameEng;//商户名称(英文)
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] MerchantNameChs;//商户名称(中文)
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TerminalTraceNo;//终端流水号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TerminalBatchNo;//终端批次号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] IcCardId;//保留域
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] BankName;//发卡行(英文)
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] TransName;//交易名称(英文)
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] CardType;//卡类型(英文)
        /// <summary>
        /// TotalInfo is the largest block at 800 characters. Every field after it, including
        /// RspMessage and the QR fields, is offset by that amount.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 800)]
        public char[] TotalInfo;//保留域
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 100)]
        public char[] RspMessage;//交易响应信息，根据响应码在各个配置文件中读取的交易响应信息
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 300)]
        public char[] Remark;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 24)]
        public char[] WTrace;//银联终端流水号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 34)]
        public char[] AIDDAT;//AID
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] APPLBL;//应用标签
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] APPNAM;//应用名称
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
        public char[] ElecTotal;//电子现金消费交易总余额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] SettleAmount;//清算金额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 50)]
        public char[] QROrderNo;//商户订单号
        /// <summary>
        /// QRMemo holds at most 300 characters, and nothing longer can be carried in this field.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 300)]
        public char[] QRMemo;//保存返回的QR码支付网关等URL相关数据。
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 23)]
        public char[] RefNum;//系统检索号
        /// <summary>
        /// platId and operId close both the request and the result with the same 20-character
        /// width. A value read here therefore fits the matching INPUT_STRUCT field without
        /// resizing.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] platId;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] operId;
    }
}
