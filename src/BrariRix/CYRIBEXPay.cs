/*
 * Drives a desktop RF card reader through mwrf32.dll and queries or posts store-card transactions
 * through EnjoyCard.dll, all from one shared object reached through Instance. OpenEquipment must
 * run first, because it stores the device handle in icdev and every reader call passes that handle
 * back. Card-block work follows a fixed order: select a card with GetCardNumb or GetCardNum,
 * authenticate a sector, then read or write; some of these methods halt the card afterwards. Each
 * native call leaves its return code in the shared state field, where 0 means success. The public
 * methods turn that code into a bool, a string or an empty result, and most of them swallow
 * exceptions.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;

namespace BrariRix
{
    public class CYRIBEXPay
    {
        /// <summary>
        /// Device handle returned by rf_init. 0 means no device is open, and CloseAllEuipment calls
        /// rf_exit only when the handle is positive.
        /// </summary>
        private int icdev = 0;
        /// <summary>
        /// Return code of the most recent native call, shared by every method; each wrapper
        /// overwrites it before testing it.
        /// </summary>
        private int state;
        private bool isComOpen = false;
        /// <summary>
        /// Set true after a successful sector or password authentication, and cleared only by
        /// InitValue in the constructor.
        /// </summary>
        private bool isAuthen;
        /// <summary>
        /// Single shared instance, created lazily; the constructor is private, so Instance is the
        /// only way to get the object.
        /// </summary>
        private static CYRIBEXPay instance = null;

        /// <summary>
        /// Store-card query: takes the request string and fills the caller's 2048-byte buffer with
        /// a fixed-position reply. GetCardNumByCRM treats a return of 0 as success.
        /// </summary>
        [DllImport("EnjoyCard.dll")]
        public static extern int ECQryEx(string strin, byte[] str);

        /// <summary>
        /// Posts a purchase or refund using the same buffer convention as ECQryEx; payAndRetund
        /// parses the reply.
        /// </summary>
        [DllImport("EnjoyCard.dll")]
        public static extern int ECConsume(string strin, byte[] str);

        /// <summary>
        /// OpenEquipment treats a positive return value as a usable device handle.
        /// </summary>
        [DllImport("mwrf32.dll")]
        public static extern int rf_init(int port, long baud);

        [DllImport("mwrf32.dll")]
        public static extern short rf_exit(int icdev);

        [DllImport("mwrf32.dll")]
        public static extern short rf_reset(int icdev, uint sec);

        [DllImport("mwrf32.dll")]
        public static extern short rf_request(int icdev, char _Mode, ref uint TagType);

        [DllImport("mwrf32.dll")]
        public static extern short rf_card(int icdev, char _Mode, ref ulong Snr);

        [DllImport("mwrf32.dll")]
        public static extern short rf_halt(int icdev);

        [DllImport("mwrf32.dll")]
        public static extern short rf_anticoll(int icdev, char _Bcnt, ref ulong IcCardNo);

        [DllImport("mwrf32.dll")]
        public static extern short rf_beep(int icdev, uint _Msec);

        [DllImport("mwrf32.dll")]
        public static extern short rf_authentication(int icdev, Int32 _Mode, Int32 _SecNr);

        [DllImport("mwrf32.dll")]
        public static extern short rf_load_key(int icdev, Int32 mode, Int32 secnr, [In] byte[] nkey);

        [DllImport("mwrf32.dll")]
        public static extern short rf_load_key_hex(int icdev, Int32 mode, Int32 secnr, String nkey);

        [DllImport("mwrf32.dll")]
        public static extern short rf_write(int icdev, Int32 adr, [In] byte[] sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_write(int icdev, Int32 adr, [In] String sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_write_hex(int icdev, Int32 adr, [In] byte[] sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_write_hex(int icdev, Int32 adr, [In] String sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_read(int icdev, Int32 adr, [Out] byte[] sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_read(int icdev, Int32 adr,
                            [MarshalAs(UnmanagedType.LPStr)] StringBuilder sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_read_hex(int icdev, Int32 adr, [Out] byte[] sdata);

        [DllImport("mwrf32.dll")]
        public static extern short rf_read_hex(int icdev, Int32 adr,
                            [MarshalAs(UnmanagedType.LPStr)] StringBuilder sdata);

        [DllImport("mwrf32.dll")]
        public static extern int a_hex(string oldValue, ref string newValue, short len);

        [DllImport("mwrf32.dll")]
        public static extern void hex_a(ref string oldValue, ref string newValue, int len);

        [DllImport("mwrf32.dll")]
        public static extern int rf_changeb3(int icdev, Byte SecNr, ref Byte KeyA, Byte B0, Byte B1, Byte B2, Byte B3, Byte Bk, ref Byte KeyB);

        [DllImport("mwrf32.dll")]
        public static extern int rf_restore(int icdev, int adr);

        [DllImport("mwrf32.dll")]
        public static extern int rf_decrement(int icdev, int adr, UInt64 Value);

        [DllImport("mwrf32.dll")]
        public static extern int rf_increment(int icdev, int adr, UInt64 Value);

        [DllImport("mwrf32.dll")]
        public static extern int rf_readval(int icdev, int adr, ref UInt64 Value);

        [DllImport("mwrf32.dll")]
        public static extern int rf_initval(int icdev, int adr, UInt64 Value);

        [DllImport("mwrf32.dll")]
        public static extern int rf_getver(int icdev, ref byte buff);

        /// <summary>
        /// Selects a card by serial number and reports back a size byte, which SelectCard returns
        /// as text.
        /// </summary>
        [DllImport("mwrf32.dll")]
        public static extern int rf_select(int icdev, ulong Snr, ref byte Size);

        [DllImport("mwrf32.dll")]
        public static extern int rf_authentication_pass(int icdev, int _Mode, int Addr, ref byte[] passbuff);

        /// <summary>
        /// True once OpenEquipment has obtained a positive handle. The setter changes only the flag
        /// and leaves icdev untouched.
        /// </summary>
        public bool IsComOpen
        {
            get { return isComOpen; }
            set { isComOpen = value; }
        }

        private CYRIBEXPay()
        {
            InitValue();
        }

        private void InitValue()
        {
            icdev = 0;
            isAuthen = false;
        }

        public static CYRIBEXPay Instance
        {
            get
            {
                // Creates the object on first access and returns that same object on every later
                // call.
                if (instance == null)
                {
                    instance = new CYRIBEXPay();
                }
                return instance;
            }
        }

        /// <summary>
        ///     打开设备，波特率115200
        /// </summary>
        public bool OpenEquipment()
        {
            // Cleared first so that a failed or throwing rf_init leaves the flag false.
            isComOpen = false;
            try
            {
                // Opens port 0 at 115200 baud. The result becomes icdev, and a value of 0 or below
                // counts as a failed open.
                icdev = rf_init(0, 115200);
                if (icdev > 0)
                {
                    isComOpen = true;
                }
            }
            catch
            {
                return false;
            }
            return isComOpen;
        }

        /// <summary>
        ///     会员卡查询
        /// </summary>
        /// <param name="strin">
        ///     <OPT_TYPE>06</OPT_TYPE ><OPTAFT_CARDNO>会员卡号</OPTAFT_CARDNO><STOR_NO>门店编码</STOR_NO>
        /// </param>
        public string GetCardNumByCRM(string strin)
        {
            // Reply buffer for ECQryEx; the fields below are copied from fixed offsets within it.
            byte[] sendByte = new byte[2048];
            string returnJsonStr = "";
            try
            {
                state = ECQryEx(strin, sendByte);
                if (state == 0)//返回正确
                {
                    // Card number: the 20 bytes at offsets 22 to 41 of the reply.
                    byte[] cardNumber = new byte[20];
                    for (int i = 0; i < 20; i++)
                    {
                        cardNumber[i] = sendByte[22 + i];
                    }
                    // Balance: the 12 bytes at offsets 172 to 183 of the reply. The last 8 bytes
                    // of this 20-byte array stay zero.
                    byte[] cardBanlance = new byte[20];
                    for (int i = 0; i < 12; i++)
                    {
                        cardBanlance[i] = sendByte[172 + i];
                    }
                    CYRIBEXPayInfo cyribexPayInfo = new CYRIBEXPayInfo();

                    cyribexPayInfo.cardNumber = Encoding.Default.GetString(cardNumber).Trim();
                    // Trim does not remove NUL characters, so the Replace is what strips the zero
                    // tail left by the 12-byte copy.
                    cyribexPayInfo.cardBalance = Encoding.Default.GetString(cardBanlance).Trim().Replace("\0", "");
                    JavaScriptSerializer js = new JavaScriptSerializer();//实例化一个能够序列化数据的类
                    // The JSON carries the CYRIBEXPayInfo fields. On a nonzero state or an
                    // exception, the method returns the empty string instead.
                    returnJsonStr = js.Serialize(cyribexPayInfo);//把对象序列化成JSON字符串
                }
            }
            catch
            { }
            return returnJsonStr;
        }

        /// <summary>
        ///     消费退货
        /// </summary>
        /// <param name="trans_type">
        ///     <OPT_TYPE>02</OPT_TYPE >    <STOR_NO>门店编码</STOR_NO> < CASH_NO>收银编码</CASH_NO> <OPER_ID>操作员编码</OPER_ID> 
        ///     < CARD01_TYPE>会员卡类型</CARD01_TYPE> <CONSUME_POINT>本次消费积分</CONSUME_POINT>
        ///     <SEQ_NO>交易流水号</SEQ_NO>  <CONSUME_AFT>本次消费金额</CONSUME_AFT> <CONSUME_PO>账单原贷累计金额</CONSUME_PO>
        /// </param>
        public bool payAndRetund(ref CYRIBEXPayInfo cyribexPayInfo)
        {
            // Builds a fixed-width request: store 10, counter 10, operator 10, card type 20 and
            // bill number 20 characters, each right-padded with spaces. PadRight never truncates,
            // so a longer value shifts every later field. This runs before the try, so a null
            // field throws to the caller instead of returning false.
            StringBuilder trans_type = new StringBuilder(1024);
            trans_type.Append(cyribexPayInfo.storeCode.PadRight(10));
            trans_type.Append(cyribexPayInfo.counterNumber.PadRight(10));
            trans_type.Append(cyribexPayInfo.operatorNumber.PadRight(10));
            trans_type.Append(cyribexPayInfo.cardType.PadRight(20));
            trans_type.Append(cyribexPayInfo.billNumber.PadRight(20));
            // isBack "0" is a sale: both amounts are left-padded with zeros to 12 characters, so
            // "1500" becomes "000000001500". Any isBack value other than "0" or "1" appends no
            // amounts.
            if (cyribexPayInfo.isBack.Equals("0"))
            {
                trans_type.Append(cyribexPayInfo.thisSaleMoney.PadLeft(12, '0'));
                trans_type.Append(cyribexPayInfo.saleMoney.PadLeft(12, '0'));
            }
            else if (cyribexPayInfo.isBack.Equals("1"))
            {
                // Refund: each amount becomes a minus sign followed by 11 zero-padded characters,
                // so "1500" becomes "-00000001500", which keeps the 12-character width.
                trans_type.Append("-");
                trans_type.Append(cyribexPayInfo.thisSaleMoney.PadLeft(11, '0'));
                trans_type.Append("-");
                trans_type.Append(cyribexPayInfo.saleMoney.PadLeft(11, '0'));
            }
            // Trailing spaces. With every field within its width, the length is 70 + 24 + 930 =
            // 1024 characters, matching the builder's capacity.
            for (int i = 0; i < 930; i++)
            {
                trans_type.Append(" ");
            }
            byte[] sendByte = new byte[2048];
            string returnJsonStr = "";

            try
            {
                // A nonzero state skips parsing and falls through to return false, leaving
                // cyribexPayInfo unchanged.
                state = ECConsume(trans_type.ToString(), sendByte);
                if (state == 0)//正确流程
                {
                    //返回码
                    byte[] isSuccess = new byte[20];
                    // Return-code text: bytes 2 to 21 of the reply.
                    for (int i = 0; i < 20; i++)
                    {
                        isSuccess[i] = sendByte[2 + i];
                    }
                    //卡号
                    byte[] cardNumber = new byte[20];
                    // Card number: bytes 22 to 41, the same offset as in the query reply.
                    for (int i = 0; i < 20; i++)
                    {
                        cardNumber[i] = sendByte[22 + i];
                    }
                    //会员卡余额
                    byte[] cardBanlance = new byte[20];
                    // Balance: the 12 bytes at offsets 42 to 53. In this reply it follows the card
                    // number directly, whereas the query reply has it at offset 172.
                    for (int i = 0; i < 12; i++)
                    {
                        cardBanlance[i] = sendByte[42 + i];
                    }
                    //封装实体类
                    cyribexPayInfo.cardNumber = Encoding.Default.GetString(cardNumber).Trim();//会员卡卡号
                    cyribexPayInfo.cardBalance = Encoding.Default.GetString(cardBanlance).Trim().Replace("\0",""); ;//会员卡余额
                    cyribexPayInfo.message = Encoding.Default.GetString(isSuccess).Trim();//返回码信息

                    // The results reach the caller through the ref parameter. True means only that
                    // ECConsume returned 0; the return-code text in message is not checked.
                    return true;
                }
            }
            catch
            {
                return false;
            }
            return false;
        }


        /// <summary>
        /// 获取模块版本号
        /// </summary>
        public string EquipmentGetver()
        {
            string strver = "";
            try
            {
                // rf_getver writes through a reference to the first element. All 64 bytes are then
                // decoded, so unwritten zero bytes end up as NUL characters in the returned
                // string.
                byte[] _Snrb = new byte[64];
                state = rf_getver(icdev, ref _Snrb[0]);
                ASCIIEncoding ascii = new ASCIIEncoding();
                strver = ascii.GetString(_Snrb);
            }
            catch
            { }
            return strver;
        }
        
        /// <summary>
        /// 关闭设备
        /// </summary>
        public void CloseAllEuipment()
        {
            try
            {
                if (icdev > 0)
                {
                    state = rf_exit(icdev);
                }
                // The handle and flag are cleared only when state is 0. If icdev was not positive,
                // rf_exit is skipped and state still holds the code from the previous call.
                if (state == 0)
                {
                    icdev = 0;
                    isComOpen = false;
                }
            }
            catch
            { }
        }

        /// <summary>
        /// 读取IC卡号
        /// </summary>
        /// <returns>string 返回区块信息 </returns>
        public string GetCardNumb()
        {
            uint TagType = 0;
            ulong cardNumb = 0;
            string cardNo = string.Empty;
            try
            {
                // Passes the character '0' as the mode to both rf_request and rf_card. The serial
                // number is returned as decimal text, and any nonzero code leaves the result
                // empty.
                state = rf_request(icdev, '0', ref TagType);
                if (state == 0)
                {
                    state = rf_card(icdev, '0', ref cardNumb);
                    if (state == 0)
                    {
                        cardNo = cardNumb.ToString();
                    }
                }
            }
            catch
            {
            }
            return cardNo;
        }

        /// <summary>
        /// 读取IC卡号
        /// </summary>
        /// <param mode0==新卡 1==初始卡></param>
        /// <returns>string 返回区块信息 </returns>
        public string GetCardNum(byte mode)
        {
            uint TagType = 0;
            ulong cardNumb = 0;
            string cardNo = string.Empty;
            try
            {
                // The mode byte becomes its decimal text and then a char, so 1 becomes '1'. A mode
                // of 10 or more makes char.Parse throw, and the catch turns that into an empty
                // result.
                state = rf_request(icdev, char.Parse(mode.ToString()), ref TagType);
                if (state == 0)
                {
                    state = rf_card(icdev, char.Parse(mode.ToString()), ref cardNumb);
                    if (state == 0)
                    {
                        cardNo = cardNumb.ToString();
                    }
                }
            }
            catch
            {
            }
            return cardNo;
        }

        /// <summary>
        /// 验证扇区
        /// </summary>
        public bool Authentication()
        {
            try
            {
                // Uses mode 4 on sector 0. The parameterless ReadCode calls this after
                // GetCardNumb.
                state = rf_authentication(icdev, 4, 0);
                if (state == 0)
                {
                    isAuthen = true;
                    return isAuthen;
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// 验证扇区
        /// </summary>
        public bool Authentication(byte secnr)
        {
            try
            {
                // Uses mode 0 on the given sector. The sector-and-block read and write methods
                // call this after GetCardNum(1).
                state = rf_authentication(icdev, 0, secnr);
                if (state == 0)
                {
                    isAuthen = true;
                    return isAuthen;
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// 验证密码
        /// </summary>
        public bool AuthenticationPass()
        {
            // Fixed six-byte key, passed with mode 0 and address 4.
            byte[] unlockch = { 255, 255, 255, 255, 255, 255 };
            try
            {
                state = rf_authentication_pass(icdev, 0, 4, ref unlockch);
                if (state == 0)
                {
                    isAuthen = true;
                    return isAuthen;
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// 指定序列号卡片
        /// </summary>
        public string SelectCard(uint cardnumber)
        {
            string cardnum = string.Empty;
            byte size = 0;
            // The uint serial widens to ulong. On success the returned text is the size byte, not
            // the serial number.
            state = rf_select(icdev, cardnumber, ref size);
            if (state == 0)
            {
                cardnum = size.ToString();
            }
            return cardnum;
        }

        /// <summary>
        /// 装入密码扇区0
        /// </summary>
        public bool load_key()
        {
            // Loads the fixed six-byte key with mode 4 into sector 0, the same mode and sector
            // that the parameterless Authentication passes.
            byte[] password = { 255, 255, 255, 255, 255, 255 };
            state = rf_load_key(icdev, 4, 0, password);
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 装入密码
        /// </summary>
        /// <param name="secnr" secrnr扇区号></param>
        public bool LoadKey(byte secnr, byte[] key)
        {
            // Uses mode 0, the same mode that Authentication(byte) passes.
            state = rf_load_key(icdev, 0, secnr, key);
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 写IC卡号
        /// </summary>
        public bool WriteCode(string writestring)
        {
            bool raise = false;
            // Select, then authenticate sector 1, then write block 4, the first block of that
            // sector. The card is halted whether or not the write succeeds, but not when selection
            // or authentication fails.
            if (!string.IsNullOrEmpty(GetCardNumb()) && Authentication(1))
            {
                state = rf_write(icdev, 4, writestring);
                if (state == 0)
                {
                    raise = true;
                }
                Halt();
            }
            return raise;
        }

        /// <summary>
        /// 写IC卡块
        /// </summary>
        /// <param secr="扇区"></param>
        /// <param addr="块地址"></param>
        /// <param writestring="写入字符"></param>
        public bool WriteCode(byte secnr, byte addr, byte[] writeData)
        {
            bool raise = false;
            if (!string.IsNullOrEmpty(GetCardNum(1)) && Authentication(secnr))
            {
                // The absolute block is sector times 4 plus the block within the sector, so sector
                // 2, block 1 gives block 9. Unlike the string-only WriteCode, this overload does
                // not halt the card.
                state = rf_write(icdev, secnr * 4 + addr, writeData);
                if (state == 0)
                {
                    raise = true;
                }
            }
            return raise;

        }

        /// <summary>
        /// 写IC卡块
        /// </summary>
        /// <param secr="扇区"></param>
        /// <param addr="块地址"></param>
        /// <param writestring="写入字符"></param>
        public bool WriteStringCode(byte secnr, byte addr, string writestring)
        {
            bool raise = false;
            if (!string.IsNullOrEmpty(GetCardNum(1)) && Authentication(secnr))
            {
                // Same block arithmetic as the byte overload, with the string overload of
                // rf_write.
                state = rf_write(icdev, secnr * 4 + addr, writestring);
                if (state == 0)
                {
                    raise = true;
                }
            }
            return raise;

        }

        /// <summary>
        /// 读IC卡号
        /// </summary>
        /// <returns>string 返回区块信息 </returns>
        public string ReadCode()
        {
            string readValue = string.Empty;
            try
            {
                if (!string.IsNullOrEmpty(this.GetCardNumb()) && Authentication())
                {
                    byte[] sdata0 = new byte[16];
                    byte[] sdata1 = new byte[16];
                    byte[] sdata2 = new byte[16];
                    byte[] sdata3 = new byte[16];
                    // Blocks 0 to 3 are each read, but state is overwritten every time, so only
                    // the block 3 read decides success, and only block 0 is decoded as UTF-8 into
                    // the result.
                    state = rf_read(icdev, 0, sdata0);
                    state = rf_read(icdev, 1, sdata1);
                    state = rf_read(icdev, 2, sdata2);
                    state = rf_read(icdev, 3, sdata3);
                    if (state == 0)
                    {
                        readValue = Encoding.UTF8.GetString(sdata0);
                    }
                    // Reached whenever selection and authentication succeeded, even if a read
                    // failed.
                    Halt();
                }
            }
            catch
            {
            }
            return readValue;
        }


        /// <summary>
        /// 读IC卡块数据
        /// </summary>
        /// <param secr="扇区"></param>
        /// <param addr="块地址"></param>
        public string ReadStringCode(byte secnr, byte addr)
        {
            string readValue = string.Empty;
            try
            {
                if (!string.IsNullOrEmpty(GetCardNum(1)) && Authentication(secnr))
                {
                    // The reader fills the builder as an ANSI string, and the result is cut to at
                    // most 16 characters.
                    StringBuilder sdata = new StringBuilder();
                    state = rf_read(icdev, secnr * 4 + addr, sdata);
                    if (state == 0)
                    {
                        readValue = sdata.ToString();
                        if (readValue.Length > 16)
                        {
                            readValue = readValue.Substring(0, 16);
                        }
                    }
                }
            }
            catch
            {
            }
            return readValue;
        }

        /// <summary>
        /// 读IC卡块数据
        /// </summary>
        /// <param secr="扇区"></param>
        /// <param addr="块地址"></param>
        public byte[] ReadCode(byte secnr, byte addr)
        {

            // This 16-byte array is returned whatever state ends up being; if selection or
            // authentication fails, it is all zeros.
            byte[] readValue = new byte[16];
            try
            {
                if (!string.IsNullOrEmpty(GetCardNum(1)) && Authentication(secnr))
                {
                    state = rf_read(icdev, secnr * 4 + addr, readValue);
                }
            }
            catch
            {
            }
            return readValue;
        }


        /// <summary>
        /// 停止RF与ISO14443卡的通信
        /// </summary>
        public bool Halt()
        {
            state = rf_halt(icdev);
            if (state == 0)
            {
                return true;
            }
            return false;
        }


        /// <summary>
        /// 复位设备
        /// </summary>
        public bool EquipmentReset()
        {
            // Passes 10 to rf_reset. On failure, Equipmentbeep(10) is called before returning
            // false.
            state = rf_reset(icdev, 10);
            if (state == 0)
            {
                return true;
            }
            else
            {
                Equipmentbeep(10);
                return false;
            }
        }

        /// <summary>
        /// 声音报警
        /// </summary>
        /// <param timelong>声音时间长度</param>
        public bool Equipmentbeep(int timelong)
        {


            return false;
        }

        /// <summary>
        /// 修改密码
        /// </summary>
        /// <param oldpassword>旧密码</param>
        /// <param newpassword>新密码</param>
        /// <returns>true成功</returns>
        public bool ChangePassword(string oldpassword, string newpassword)
        {
            // Each password is 12 hex digits, the six bytes of a key.
            byte[] oldData = Enumerable.Range(0, 6).Select(i => Convert.ToByte(oldpassword.Substring(i * 2, 2), 16)).ToArray();
            byte[] newData = Enumerable.Range(0, 6).Select(i => Convert.ToByte(newpassword.Substring(i * 2, 2), 16)).ToArray();
            // The old key opens sector 1; the new key is then written there as key A and key B,
            // passed by reference to the array's first element, with fixed access bytes.
            if (LoadKey(1, oldData) && !string.IsNullOrEmpty(GetCardNum(1)) && Authentication(1))
            {
                state = rf_changeb3(icdev, 1, ref newData[0], 255, 7, 128, 105, 0, ref newData[0]);
            }
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 循环钱包初始化
        /// </summary>
        public bool EquipmentInit(byte Address, uint initValue)
        {
            // Address is an absolute block number, not a sector plus a block as in the read and
            // write methods.
            state = rf_initval(icdev, Address, initValue);
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 读钱包
        /// </summary>
        public bool EquipmentReadval(byte Address, out ulong blockInfo)
        {
            blockInfo = 0;
            // The value read is handed back in blockInfo; the result reports whether rf_readval
            // succeeded.
            state = rf_readval(icdev, Address, ref blockInfo);
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 钱包加
        /// </summary>
        public bool EquipmentInCrement(byte Address, uint addValue)
        {
            // The uint amount widens to UInt64 for the native call, so every uint value fits.
            state = rf_increment(icdev, Address, Convert.ToUInt64(addValue));
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 钱包减
        /// </summary>
        public bool EquipmentDeCrement(byte Address, uint deValue)
        {
            // Same widening as EquipmentInCrement. The result reflects only the return code of
            // rf_decrement.
            state = rf_decrement(icdev, Address, Convert.ToUInt64(deValue));
            if (state == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 钱包还原
        /// </summary>
        public bool EquipmentRestore(byte Address)
        {
            state = rf_restore(icdev, Address);
            if (state == 0)
            {
                return true;
            }
            return false;
        }


    }//End

}
