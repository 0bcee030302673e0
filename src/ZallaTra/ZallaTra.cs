/*
 * Describes the two records the terminal library returns on its ECR interface: a per-transaction
 * response and a totals summary. Native code fills every field at a byte position fixed by
 * declaration order and the SizeConst widths. Pack = 1 rules out padding, so those positions
 * depend only on the widths. Many fields are written only on success or for particular transaction
 * kinds. The others keep whatever the arrays held before the call, which is all '\0' for a freshly
 * allocated new char[n].
 */
using System.Runtime.InteropServices;

namespace ZallaTra
{
    //所有参数都需用char[]类型来声明，以便PInvoke时参数长度可变
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct ECR_RESPONSE
    {
        /// <summary>
        /// With one-byte ANSI chars the response spans 842 bytes, with CMD at offset 0, TYPE at 30,
        /// CARD at 50, STATUS at 90 and RESP at 130. Inserting, removing or resizing any field
        /// shifts every later offset, so the native side would read the wrong bytes. Each array
        /// should be allocated at exactly its SizeConst length, because marshalling uses the
        /// declared width.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 30)]
        public char[] CMD;//交易命令，在动态库的前置命令接口中传入，ECR返回时不变,如"ECR_SALE"
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] TYPE;//交易类别，在动态库的前置命令接口中传入， ECR返回时不变
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] CARD;//卡片伙伴标识，在动态库的前置命令接口中基于终端参数文件读取，ECR返回时不变
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] STATUS;//终端操作状态，ECR返回时对应终端状态，具体值如下定义 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] RESP;//主机响应码，在消费撤销，查询等成功的交易后返回主机响应码，对应EMV55域的8A域 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TRACE;//终端流水号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] DATE;//交易日期，串格式，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] TIME;//交易时间，串格式，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] APPCODE;//交易授权码,对应EMV62域的02域 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] PAN;//交易卡号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] EXPDATE;//交易卡片有效期，交易成功后返回 
        /// <summary>
        /// Amounts arrive as 12-character text, not as a number, and must be trimmed of padding
        /// before they are parsed.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] AMT;//实际交易金额，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 10)]
        public char[] TIPS;//实际消费小费金额，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public char[] ENTRYMODE;//消费方式，取值请参考5﹒4
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] TERMINALID;//终端号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] MERCHANTID;//商户号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 30)]
        public char[] CARDHOLDERNAME;//持卡人姓名，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] BATCHNO;//终端批次号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] REFNUM;//系统参考号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
        public char[] ECRREF;//ECR参考号，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] APP;//应用类型，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 14)]
        public char[] AID;//应用标识，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
        public char[] TC;//TC值，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 5)]
        public char[] CURRCODE;//对应EMV 55域的5F2A域,参考这张表5.2.1.国家货币代码
        /// <summary>
        /// The value has eight digits and, as in the example, five implied decimals, so the largest
        /// rate the field can express is 999.99999.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] FXRATE;//汇率， DCC交易成功后返回，格式为8位整型值，比如返回值为7676765，转换小数后为76.76765
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] FOREIGNAMT;//转换外币后交易金额， DCC交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 200)]
        public char[] DCCMSG;//DCC返回的汇率信息字符串， DCC交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] TENDER;//人民币(CNY)或美元(USD)支付，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
        public char[] ORDERNUM;//分期付款14域交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public char[] PERIODNO;//分期期数，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] FIRSTPAYAMOUNT;//分期首付款，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] FEE;//分期手续费，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public char[] ORIGINALAUTHCODE;//原交易授权码，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 5)]
        public char[] DCCCURRENCYNAME;//境外币种名称，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] DCCTOTALAMOUNT;//境外币种总额，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] DCCTIPAMOUNT;//境外币种小费，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 10)]
        public char[] TVR;//终端验证结果，交易成功且为IC卡交易后返回，对应55域9f26域 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] TSI;//交易状态信息，交易成功且为IC卡交易后返回，对应EMV 55域9B域 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] ATC;//ATC，交易成功且为IC卡交易后返回，， 对应EMV 55域9F36域 
        /// <summary>
        /// SIGNATURE is a single character at offset 712, directly after TVR, TSI and ATC (704, 708
        /// and 710 bytes in).
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public char[] SIGNATURE;//签名样式，处理结果代码为’40’时返回，其他情况为不返回，可能的取值和含义如下 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 17)]
        public char[] INTEGRALNO;//积分卡号，处理结果代码为’E0’(积分交易)，且成功交易完毕后，返回该属性 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 17)]
        public char[] INTEGRALREBATE;// 积分返利， 处理结果代码为’E0’(积分交易)，且成功交易完毕后，返回该属性 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 17)]
        public char[] INTEGRALSELPAY;//积分已消费，处理结果代码为’E0’(积分交易)，且成功交易完毕后，返回该属性 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 17)]
        public char[] INTEGRALBALANCE;//积分卡中的余额 ，处理结果代码为’E0’(积分交易)，且成功交易完毕后，
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 30)]
        public char[] TRANSACTIONTYPE;//交易类型，交易成功后返回，现在已经没有什么意义 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 5)]
        public char[] DCCMARKUP;//DCC Markup汇率 ， DCC交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] ORIGINALREFNUM;//原系统流水号，与BATCH表的ref_num对应，交易成功后返回 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] CARDORGTRACE;//原交易终端流水号，交易成功后返回 

        /// <summary>
        /// PANSEQUENCENUM fills bytes 839 to 841, so the record ends at 842.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
        public char[] PANSEQUENCENUM;//卡片序列号，交易成功后返回,EMV卡交易时有该项返回
    }

    //ECR_SUMMARY按返回的商户分笔或收银员汇总或者是签到返回的码渠道返回的信息，只返回签到返回的信息。
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct ECR_SUMMARY
    {
        /// <summary>
        /// ECR_SUMMARY begins with the same CMD (30) and TYPE (20) fields as ECR_RESPONSE but has
        /// no CARD field. STATUS therefore sits at byte 50 here and at byte 90 there. The whole
        /// summary spans 210 bytes.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 30)]
        public char[] CMD;//交易命令，在动态库的前置命令接口中传入，ECR返回时不变,如"ECR_SALE"
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
        public char[] TYPE;//交易类别，在动态库的前置命令接口中传入， ECR返回时不变
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
        public char[] STATUS;//终端操作状态，ECR返回时对应终端状态，具体值如下定义 
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
        public char[] TERMINALID; //终端号
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] MERCHANTID;//商户号
        /// <summary>
        /// Counts use 12 characters and money totals use 19, so a total has room for seven more
        /// characters than a single transaction's 12-character AMT.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] SALECNT;//消费成功笔数
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] SALEAMT;//消费总金额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] REFUNDCNT;//退货笔数
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] REFUNDAMT;//退货总金额
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 12)]
        public char[] INSTALLMENTCNT;//分期消费笔数
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public char[] INSTALLMENTAMT;//分期消费总金额
    }
}
