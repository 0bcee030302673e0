/*
 * Exposes the bridge's device and payment operations as public methods. Each method takes either a
 * plain string or an object array of positional arguments, unpacks it and hands the values to a
 * device or terminal object such as FreshWay.Instance, Aclas.Instance, Zonerich.Instance,
 * Digital.Instance, Epson.Instance, ESCPrinter.Instance or RongTa.Instance. Most device operations
 * pair a public Task<object> entry point with a helper that does the work synchronously and
 * returns a bool, a string, or a Task<bool> that only carries a value already fixed. Payment
 * handlers parse a JSON string, copy known keys into a terminal-specific info object and pass it
 * by ref to that terminal's Pay method. They then build a reply string: code 200 with the
 * serialized object, 888 with the terminal's message, or 777 with the exception message.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using System.IO.Ports;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Threading.Tasks;
using System.Web;
using agree;
using EpsonStatusAPI;
using print;
using Print;
using EscPOS;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Pos;
using MQ;
using System.Collections.Generic;

namespace print {
    /// <summary>
    /// Declares no fields, so every call stands alone. The only state touched outside the called
    /// device objects is the sand.ini file that SandPosPayAsync writes next to the assembly.
    /// </summary>
    public class Print {

        /// <summary>
        /// 将字符串直接打印到LPT1
        /// </summary>
        /// <param name="str">字符串</param>
        /// <returns></returns>
        public async Task<object> PrintStr(string str)
        {

            // Awaits PrintAsync, whose bool comes from LPTPrinter.PrintLine on the port named
            // LPT1. The port name is fixed inside PrintAsync and cannot be chosen by the caller.
            return await PrintAsync(str);
        }

        /// <summary>
        /// 打印到LPT1端口的异步方法
        /// </summary>
        /// <param name="str">数据</param>
        /// <returns></returns>
        private Task<bool> PrintAsync(string str)
        {
            bool result = true;
            // A new LPTPrinter is built on every call, so this class keeps no printer object
            // between requests.
            LPTPrinter lptPrinter = new LPTPrinter("LPT1");
            result = lptPrinter.PrintLine(str);
            // PrintLine has already run by this point. The returned task only carries its bool, so
            // the printing happens synchronously inside PrintAsync itself.
            return Task.FromResult(result);
        }

        /// <summary>
        /// 将字符串打印到指定的串口转USB接口的打印机
        /// </summary>
        /// <param name="input">数据对象</param>
        /// <returns></returns>
        public async Task<object> PrintSerialStr(object input)
        {
            // input must be an object[] at run time, holding at least six elements in the order
            // text, port, baud rate, parity, stop bits, data bits. Any other type makes the cast
            // throw InvalidCastException.
            object[] array = (object[])input;
            string str = "";
            string port = "";
            int baudRate = 9600;
            string parity = "";
            string stopBits = "";
            int dataBits = 8;

            // Each pass reads the same fixed indices, so one pass or six give the same values. An
            // empty array skips the loop and keeps the defaults 9600 and 8 with empty text and
            // port. An array of one to five elements throws IndexOutOfRangeException at the first
            // missing index.
            for (int i = 0; i < array.Length; ++i)
            {
                str = array[0].ToString();
                port = array[1].ToString();
                // Baud rate and data bits go through Convert.ToInt32, so "115200" becomes 115200
                // and a non-numeric string throws FormatException. Parity and stop bits are passed
                // on as the strings received.
                baudRate = Convert.ToInt32(array[2].ToString());
                parity = array[3].ToString();
                stopBits = array[4].ToString();
                dataBits = Convert.ToInt32(array[5].ToString());
            }
            return await PrintSerialAsync(str, port, baudRate, parity, stopBits, dataBits);
        }

        /// <summary>
        /// 打印到指定的串口转USB接口的打印机的异步方法
        /// </summary>
        /// <param name="str">数据</param>
        /// <returns></returns>
        private Task<bool> PrintSerialAsync(string str, string port, int baudRate, string parity, string stopBits, int dataBits)
        {
            bool result = true;
            // The serial settings go straight to the SerialPortPrinter constructor with no
            // checking in this class. A new printer object is built for each request.
            SerialPortPrinter serialPortPrinter = new SerialPortPrinter(port, baudRate, parity, stopBits, dataBits);

            // The bool from PrintLine is the value the caller finally receives, carried by the
            // task built on the next line.
            result = serialPortPrinter.PrintLine(str);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打印价签
        /// </summary>
        /// <param name="input">纸张宽度、纸张高度和打印内容</param>
        /// <returns></returns>
        public async Task<object> PrintPriceTag(object input)
        {
            // Expects page width, page height and the tag text at indices 0, 1 and 2. Width and
            // height are not parsed here and reach PriceTagPrinter as text.
            object[] array = (object[])input;
            string pagewidth = ""; //纸张宽度
            string pageheight = ""; //纸张高度

            string str = "";
            for (int i = 0; i < array.Length; ++i)
            {
                pagewidth = array[0].ToString();
                pageheight = array[1].ToString();
                str = array[2].ToString();
            }

            return await PrintPriceTagAsync(pagewidth, pageheight, str);
        }

        /// <summary>
        /// 打印价签的异步方法
        /// </summary>
        /// <param name="message">数据</param>
        /// <returns></returns>
        private Task<bool> PrintPriceTagAsync(string pagewidth, string pageheight, string message)
        {
            bool result = true;
            // message holds several tags separated by '#', and each tag is two fields separated by
            // '$'. For "A$1.50#B$2.00#" the split gives "A$1.50", "B$2.00" and a trailing empty
            // item; the empty item is skipped and two tags print.
            string[] printerArray = message.Split('#');

            foreach (string item in printerArray)
            {
                if (item.Length > 0)
                {
                    var array = item.Split('$');
                    // An item with one field, or with three or more '$'-separated parts, is passed
                    // over without any report. A stray '$' inside a field therefore drops that
                    // whole tag.
                    if (array.Length == 2)
                    {
                        // A fresh PriceTagPrinter is created for each tag, and every tag gets the
                        // same page width and height.
                        PriceTagPrinter priceTagPrinter = new PriceTagPrinter();
                        priceTagPrinter.Print(array[0], array[1], pagewidth, pageheight);
                    }
                }
            }

            // result keeps its initial true, so the task reports true even when every item was
            // skipped.
            return Task.FromResult(result);
        }

        /// <summary>
        /// 将字符串打印到TSC打印机
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> PrintTSCPriceTag(object input)
        {
            // Positional arguments are printer name, tag text, page width and page height. Four
            // elements are required, with the same indexing rules as the other unpackers.
            object[] array = (object[])input;
            string printerName = ""; //打印机名称，互相区分
            string message = "";
            string pageWidth = ""; //纸张宽度
            string pageHeight = ""; //纸张高度

            for (int i = 0; i < array.Length; ++i)
            {
                printerName = array[0].ToString();
                message = array[1].ToString();
                pageWidth = array[2].ToString();
                pageHeight = array[3].ToString();
            }

            return await PrintTSCPriceTagAsync(printerName, message, pageWidth, pageHeight);
        }

        /// <summary>
        /// PrintTSCPriceTag异步方法
        /// </summary>
        /// <param name="printerName"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        private Task<bool> PrintTSCPriceTagAsync(string printerName, string message, string pageWidth, string pageHeight)
        {
            bool result = true;
            // Tags are split on '#' and only items containing '@' are printed, so empty items and
            // items without '@' are dropped. The '@' stays inside the string handed to PrintImage,
            // so the printer class receives the item whole.
            string[] printerArray = message.Split('#');

            foreach (string item in printerArray)
            {
                if (item.Contains("@"))
                {
                    TSCPriceTagPrinter printer = new TSCPriceTagPrinter();
                    // A new TSCPriceTagPrinter is made per tag, and each call passes the fixed
                    // string "false" as its fifth argument.
                    printer.PrintImage(printerName, item, pageWidth, pageHeight, "false");
                }
            }

            return Task.FromResult(result);
        }

        /// <summary>
        /// 在第二块屏幕显示
        /// </summary>
        /// <returns></returns>
        public async Task<object> ShowOnSecondaryScreen(string url)
        {
            // Forwards the URL unchanged to MutliScreen.Instance.ShowOnSecondaryScreen through the
            // helper below. The caller gets true unless that call throws.
            return await ShowOnSecondaryScreenAsync(url);
        }

        /// <summary>
        /// 显示在客显上的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> ShowOnSecondaryScreenAsync(string url)
        {
            bool result = true;
            // The call is made through the Instance property, so every request reaches the same
            // secondary-screen object that Refresh and Close also use.
            MutliScreen.Instance.ShowOnSecondaryScreen(url);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 刷新第二块屏幕显示
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> RefreshSecondaryScreen(object input)
        {
            // Index 0 is the refresh type and index 1 the payload. Both are read as strings, and
            // two elements are required.
            object[] array = (object[])input;
            string type = ""; //导航结果false/数据result
            string message = "";

            for (int i = 0; i < array.Length; ++i)
            {
                type = array[0].ToString();
                message = array[1].ToString();
            }

            // The type and message pair goes unchanged to
            // MutliScreen.Instance.RefreshSecondaryScreen, which decides how each type is handled.
            return await RefreshSecondaryScreenAsync(type, message);
        }

        /// <summary>
        /// 刷新第二块屏幕显示的异步方法
        /// </summary>
        /// <param name="type"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        private Task<bool> RefreshSecondaryScreenAsync(string type, string message)
        {
            bool result = true;
            MutliScreen.Instance.RefreshSecondaryScreen(type, message);
            return Task.FromResult(result);
        }


        /// <summary>
        /// 关闭第二块屏幕
        /// </summary>
        /// <returns></returns>
        public async Task<object> CloseSecondaryScreen(object input)
        {
            // The host's argument is not used. It closes whatever ShowOnSecondaryScreen opened on
            // the shared MutliScreen.Instance.
            return await closeSecondaryScreenAsync();
        }

        /// <summary>
        /// 关闭屏幕异步方法
        /// </summary>
        /// <returns></returns>
        private Task<bool> closeSecondaryScreenAsync()
        {
            bool result = true;
            // An exception from CloseSecondaryScreen is not caught here. Because the call sits
            // inside an async method's body, it is carried back to the caller in the returned
            // task.
            MutliScreen.Instance.CloseSecondaryScreen();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打开电子秤钱箱连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> FreshWayOpen1(object input)
        {
            // Returns the string from FreshWay.Instance.open() through openAsync1. Unlike
            // FreshWayOpen, an exception from open() is not caught in this path.
            return await openAsync1();
        }

        /// <summary>
        /// open电子秤异步方法
        /// </summary>
        /// <returns></returns>
        private Task<string> openAsync1()
        {
            // open() runs before the task is created, so its string is already fixed when the task
            // object is built.
            string result = FreshWay.Instance.open();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打开电子秤钱箱连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> FreshWayOpen(string str)
        {
            // str is not used. The async method contains no await, so openAsync runs synchronously
            // on the caller's thread and its string comes back in a completed task.
            return openAsync(str);
        }

        /// <summary>
        /// open电子秤方法
        /// </summary>
        /// <returns></returns>
        public String openAsync(string str)
        {
            // Returns the string from open() on success. On failure it returns the exception's
            // Message instead, so both outcomes reach the caller as plain strings and can only be
            // told apart by their content.
            string result = "";
            try
            {
                result = FreshWay.Instance.open();
                return result;
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        /// <summary>
        /// 关闭电子秤钱箱连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> FreshWayClose(object input)
        {
            // Closes the FreshWay connection through closeAsync. An exception thrown by close()
            // ends up in the task this async method returns.
            return await closeAsync();
        }

        /// <summary>
        /// 关闭电子秤异步方法
        /// </summary>
        /// <returns></returns>
        private Task<bool> closeAsync()
        {
            bool result = true;
            // close() takes no arguments and its outcome is not reflected in result, which stays
            // true.
            FreshWay.Instance.close();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 激活清零
        /// </summary>
        /// <param name="url">请求地址</param>
        /// <returns></returns>
        public async Task<object> FreshWayZeroReset(string url)
        {
            // The url argument is not forwarded, because zeroReset takes no arguments. Callers may
            // pass any value.
            return await zeroResetAsync(url);
        }

        /// <summary>
        /// 激活清零的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> zeroResetAsync(string url)
        {
            // result stays true regardless of what zeroReset does. Only an exception changes what
            // the caller sees.
            bool result = true;
            FreshWay.Instance.zeroReset();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 一键去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> FreshWayTouchTare(string url)
        {
            // url is not used. The tare command itself comes from FreshWay.Instance.OneTouchTare,
            // called by the helper below.
            return await OneTouchTareAsync(url);
        }

        /// <summary>
        /// 一键去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> OneTouchTareAsync(string url)
        {
            bool result = true;
            FreshWay.Instance.OneTouchTare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 清除去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> FreshWayClearTare(string url)
        {
            // url is not used. ClearTare is called with no arguments, the counterpart to the
            // one-touch tare above.
            return await ClearTareAsync(url);
        }

        /// <summary>
        /// 清除去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> ClearTareAsync(string url)
        {
            bool result = true;
            FreshWay.Instance.ClearTare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 预置去皮
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        public async Task<object> FreshWayDigitalTare(string str)
        {
            // str is the preset tare weight as text. It is passed unparsed to
            // FreshWay.Instance.digitalTare, so any format checks happen there.
            return await DigitalTareAsync(str);
        }

        /// <summary>
        /// 预置去皮的异步方法
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        private Task<bool> DigitalTareAsync(string str)
        {
            bool result = true;
            FreshWay.Instance.digitalTare(str);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> FreshWayOpenCashDrawer(string str)
        {
            // str is not forwarded. The drawer is opened through FreshWay.Instance.OpenCashDrawer
            // with no arguments.
            return await OpenCashDrawerAsync(str);
        }

        /// <summary>
        /// 打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> OpenCashDrawerAsync(string str)
        {
            bool result = true;
            FreshWay.Instance.OpenCashDrawer();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 测试方法
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public async Task<object> FreshWayTest(string str)
        {
            // Calls FreshWay.Instance.Test through TestAsync and ignores str. The reply is true
            // unless Test throws.
            return await TestAsync(str);
        }

        /// <summary>
        /// 测试异步使用
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        private Task<bool> TestAsync(string str)
        {
            bool result = true;
            FreshWay.Instance.Test();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> FreshWayPrintLine(object input)
        {
            // The whole input object goes to FreshWay.Instance.PrintLine without unpacking, so its
            // expected shape is whatever PrintLine accepts.
            return await PrintLineAsync(input);
        }

        /// <summary>
        /// 普通打印异步方法
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private Task<bool> PrintLineAsync(object input)
        {
            bool result = true;
            FreshWay.Instance.PrintLine(input);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打印小票并且打印二维码
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> FreshWayPrintLineAndCode(object input)
        {
            // Positional arguments are receipt text, tail text, code content and a path. All four
            // indices are read, so fewer than four elements throws IndexOutOfRangeException.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";
            string path = "";

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
                path = array[3].ToString();

            }
            // FreshWayPrintLineAndCodeAsync is an ordinary synchronous method. Its bool is boxed
            // as the object result of this method's completed task.
            return FreshWayPrintLineAndCodeAsync(text, tail, code, path);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public bool FreshWayPrintLineAndCodeAsync(string text, string tail, string code, string path)
        {
            bool result = true;
            // The four strings go to PrintLineAndCode in the same order they were unpacked. result
            // stays true whatever that call does short of throwing.
            FreshWay.Instance.PrintLineAndCode(text, tail, code, path);
            return result;
        }

        /// <summary>
        /// 打印图片
        /// </summary>
        /// <param name="input">图片路径和打印机宽度</param>
        /// <returns></returns>
        public async Task<object> FreshWayPrintImage(object input)
        {
            // Index 2 is optional. Only the exact strings "True" and "true" turn supMidOfPrint on,
            // so "TRUE", "1" or a missing third element leave it off. An array of four or more
            // elements also leaves it off, because the flag is only read when Length is exactly 3.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";
            bool supMidOfPrint = false;

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
                if (array.Length == 3)
                {
                    if ("True".Equals(array[2].ToString()) || "true".Equals(array[2].ToString()))
                    {
                        supMidOfPrint = true;
                    }
                }
            }
            return FreshWayPrintImageAsync(message, pageWidth, supMidOfPrint);
        }

        /// <summary>
        /// 打印图片方法
        /// </summary>
        /// <param name="message">图片路径</param>
        /// <param name="pageWidth">打印机宽度</param>
        /// <returns></returns>
        public bool FreshWayPrintImageAsync(string message, string pageWidth, bool supMidOfPrint)
        {
            bool result = true;
            // The image source, page width and flag go to FreshWay.Instance.PrintImage unchanged.
            FreshWay.Instance.PrintImage(message, pageWidth, supMidOfPrint);
            return result;
        }

        /// <summary>
        /// 获取设置的打印机
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> getPrinter(object input)
        {
            // input is the host's array (object[]; a string[] also passes). Three entries are
            // required: receipt printer, tag printer and scanner.
            object[] printers = (object[])input;
            string Printer = "";
            string TagPrinter = "";
            string Scanner = "";

            for (int i = 0; i < printers.Length; ++i)
            {
                Printer = printers[0].ToString();
                TagPrinter = printers[1].ToString();
                Scanner = printers[2].ToString();
            }

            // The three names are only written to the console by the static helpers below. Nothing
            // is stored, and the method always returns null to its caller.
            usePrinter(Printer);
            useTagPrinter(TagPrinter);
            useScanner(Scanner);

            return null;
        }

        /// <summary>
        /// 使用的打印机
        /// </summary>
        /// <returns></returns>
        public static void usePrinter(string printer)
        {
            // Writes the name to standard output and does nothing else. The same holds for
            // useTagPrinter and useScanner.
            Console.WriteLine(printer);
        }

        /// <summary>
        /// 使用的标签打印机
        /// </summary>
        /// <returns></returns>
        public static void useTagPrinter(string printer)
        {
            Console.WriteLine(printer);
        }

        /// <summary>
        /// 使用的扫描枪
        /// </summary>
        /// <returns></returns>
        public static void useScanner(string printer)
        {
            Console.WriteLine(printer);
        }

        /// <summary>
        /// 杉德POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> SandPosPay(string str)
        {
            // The async method has no await, so SandPosPayAsync runs synchronously and its JSON
            // string is returned in a completed task.
            return SandPosPayAsync(str);
        }
        /// <summary>
        /// 获取Dll所在的文件夹
        /// </summary>
        /// <returns>DLL路径</returns>
        public static string AssemblyDirectory
        {
            get
            {
                // CodeBase gives the assembly's location as a URI. UriBuilder extracts its path,
                // UnescapeDataString turns escapes such as %20 back into characters, and
                // GetDirectoryName drops the file name. What remains is the folder holding the
                // DLL, which SandPosPayAsync uses to place sand.ini.
                string codeBase = Assembly.GetExecutingAssembly().CodeBase;
                UriBuilder uri = new UriBuilder(codeBase);
                string path = Uri.UnescapeDataString(uri.Path);
                return Path.GetDirectoryName(path);
            }
        }
        public String SandPosPayAsync(string str)
        {
            // The default result echoes the input behind a fixed prefix. It is returned when
            // deserialization yields null, so that case gets plain text rather than a JSON reply.
            string result = "杉德支付接收:" + str;
            string com = "";
            try
            {
                // Money, CardType and TransType are read without ContainsKey. A request lacking
                // any of them throws NullReferenceException on ToString and ends in the 777 reply.
                // Every other key is optional.
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    // The TryParse result is not tested, so a Money value that is not a decimal,
                    // such as "abc", reaches the terminal as 0 instead of failing.
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    SandPosInterface.SandPosInfo sandPosInfo = new SandPosInterface.SandPosInfo();
                    // CardType fills SandPayType and TransType fills SandTransType. Both are
                    // copied as text without checking against any list of allowed values.
                    sandPosInfo.SandPayType = jsonMessage["CardType"].ToString();
                    sandPosInfo.SandTransType = jsonMessage["TransType"].ToString();
                    sandPosInfo.TradeMoney = money;
                    //交易码
                    if (jsonMessage.ContainsKey("TradeCode")) sandPosInfo.TradeCode = jsonMessage["TradeCode"].ToString();
                    //门店
                    if (jsonMessage.ContainsKey("storeCode")) sandPosInfo.storeCode = jsonMessage["storeCode"].ToString();
                    //操作员
                    if (jsonMessage.ContainsKey("operatorCode")) sandPosInfo.operatorCode = jsonMessage["operatorCode"].ToString();
                    //串口,输入2表示，COM2
                    if (jsonMessage.ContainsKey("com"))
                    {
                        // The com key accepts two forms naming the same port. "COM2", or "com2"
                        // since the test uppercases, keeps the text after the first three
                        // characters, "2"; a bare "2" is parsed directly; either way COM becomes
                        // 2. Text such as "port2" or "COMx" makes int.Parse throw and ends in 777.
                        // The number is then written as key com under section COMDEF of sand.ini
                        // in AssemblyDirectory, before Pay runs.
                        com = jsonMessage["com"].ToString();
                        if (com.ToUpper().Contains("COM"))
                        {
                            //串口,COM2,输入字符串传2
                            sandPosInfo.COM = int.Parse(com.Substring(3, com.Length - 3));
                        }
                        else
                        {
                            //串口,输入2表示，COM2
                            sandPosInfo.COM = int.Parse(com);
                        }
                        //写入配置文件
                        WritePrivateProfileString("COMDEF", "com", sandPosInfo.COM.ToString(), AssemblyDirectory + "\\sand.ini");
                    }
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) sandPosInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //交易参考号
                    if (jsonMessage.ContainsKey("ReferenceCode")) sandPosInfo.ReferenceCode = jsonMessage["ReferenceCode"].ToString();
                    //交易日期
                    if (jsonMessage.ContainsKey("TradeDate")) sandPosInfo.TradeDate = jsonMessage["TradeDate"].ToString();
                    // Pay receives the info object by ref. On true, the object as Pay left it is
                    // serialized whole into the data member. On false, its Message text becomes
                    // the 888 message.
                    if (SandPosInterface.SandPos.Pay(ref sandPosInfo))
                    {

                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(sandPosInfo) + "}";
                    }
                    else
                    {
                        // If Message is null, ToString throws here and the reply becomes the 777
                        // form instead of 888.
                        result = JsonConvert.SerializeObject(new { code = 888, message = sandPosInfo.Message.ToString() });
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Any exception from parsing, field copying, the ini write or Pay is logged in
                // full through Logger.WriteLine. The caller receives only code 777 and the
                // exception's Message.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
        }
        #region 工商POS
        /// <summary>
        /// Win32 profile API from kernel32 that writes one key=value pair into a section of an ini
        /// file, creating the file or section when absent. Only SandPosPayAsync calls it.
        /// </summary>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
        /// <summary>
        /// 工银POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> OBDEVANPosPay(string str)
        {
            // Runs OBDEVANPosPayAsync synchronously and returns its reply string in a completed task.
            return OBDEVANPosPayAsync(str);
        }

        /// <summary>
        /// 工银POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String OBDEVANPosPayAsync(string str)
        {
            // Echo text returned unchanged when the request deserializes to null, in the same way
            // as the other payment handlers.
            string result = "工商银行POS支付接收：" + str;
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    // Money is required, and a value that fails TryParse reaches the terminal as
                    // 0. Every other key below is optional and left at the info object's default
                    // when absent.
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    OBDEVANPosInterface.OBDEVANPosInfo obdevanPosInfo = new OBDEVANPosInterface.OBDEVANPosInfo();
                    obdevanPosInfo.TransAmount = money;
                    if (jsonMessage.ContainsKey("TransType"))
                    {
                        obdevanPosInfo.TransType = jsonMessage["TransType"].ToString();
                    }
                    if (jsonMessage.ContainsKey("MultiId"))
                    {
                        obdevanPosInfo.MultiId = jsonMessage["MultiId"].ToString();
                    }
                    if (jsonMessage.ContainsKey("MisTraceNo"))
                    {
                        obdevanPosInfo.MisTraceNo = jsonMessage["MisTraceNo"].ToString();
                    }
                    if (jsonMessage.ContainsKey("BillInfo"))
                    {
                        obdevanPosInfo.BillInfo = jsonMessage["BillInfo"].ToString();
                    }
                    if (jsonMessage.ContainsKey("ReferenceCode"))
                    {
                        // The request key ReferenceCode fills the ReferNo field.
                        // VELTATIAPrePayAsync fills the same field from VoucherCode instead.
                        obdevanPosInfo.ReferNo = jsonMessage["ReferenceCode"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        obdevanPosInfo.TradeDate = jsonMessage["TradeDate"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TerminalId"))
                    {
                        obdevanPosInfo.TerminalId = jsonMessage["TerminalId"].ToString();
                    }
                    //扫码支付需要传的参数
                    if (jsonMessage.ContainsKey("QRCardNO"))
                    {
                        // QRCardNO and QROrderNo are copied only when present, so a card payment
                        // request can omit them entirely.
                        obdevanPosInfo.QRCardNO = jsonMessage["QRCardNO"].ToString();
                    }
                    if (jsonMessage.ContainsKey("QROrderNo"))
                    {
                        obdevanPosInfo.QROrderNo = jsonMessage["QROrderNo"].ToString();
                    }
                    // OBDEVANPos.Pay works on the object by ref. Its state after the call is what the
                    // 200 reply serializes.
                    if (OBDEVANPosInterface.OBDEVANPos.Pay(ref obdevanPosInfo))
                    {

                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(obdevanPosInfo) + "}";
                    }
                    else
                    {
                        // A null Message throws on ToString at this point, which moves the reply
                        // to the 777 form.
                        string msg = obdevanPosInfo.Message.ToString();
                        msg.Replace(" ", "");
                        result = JsonConvert.SerializeObject(new { code = 888, message = msg });
                    }
                }
            }
            catch (Exception ex)
            {
                // The full exception goes to the log while the reply carries only its Message. The
                // catch returns directly, so the return after the try is never reached on this
                // path.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
            // Reached after a normal pass. It holds either the 200 or 888 JSON, or the echo text
            // when deserialization yielded null.
            return result;
        }
        #endregion
        #region 工商POS
        /// <summary>
        /// 工商POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> TalvevoOBDEVANPosPay(string str)
        {
            // Runs TalvevoOBDEVANPosPayAsync synchronously and wraps its reply string in a completed
            // task.
            return TalvevoOBDEVANPosPayAsync(str);
        }

        /// <summary>
        /// 工商POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String TalvevoOBDEVANPosPayAsync(string str)
        {
            // Echo text for the null-deserialization case, with its own prefix so logs and replies
            // show which handler answered.
            string result = "工银澳门POS支付接收：" + str;
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    string money;
                    // Money is kept as the text JToken.ToString produces and goes to a string
                    // TransAmount with no decimal parsing, so it is not turned into 0 when
                    // malformed. A missing Money key still throws and ends in 777.
                    money = jsonMessage["Money"].ToString();
                    NorbeLix.TalvevoOBDEVANPosInfo obdevanPosInfo = new NorbeLix.TalvevoOBDEVANPosInfo();
                    obdevanPosInfo.TransAmount = money;
                    if (jsonMessage.ContainsKey("TransType"))
                    {
                        obdevanPosInfo.TransType = jsonMessage["TransType"].ToString();
                    }
                    // This handler reads VouchCode, not VoucherCode, and has no ReferenceCode or
                    // MisTraceNo mapping. Requests meant for OBDEVANPosPay must be reshaped before
                    // being sent here.
                    if (jsonMessage.ContainsKey("VouchCode"))
                    {
                        obdevanPosInfo.VouchCode = jsonMessage["VouchCode"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        obdevanPosInfo.TradeDate = jsonMessage["TradeDate"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TerminalId"))
                    {
                        obdevanPosInfo.TerminalId = jsonMessage["TerminalId"].ToString();
                    }
                    //扫码支付需要传的参数
                    if (jsonMessage.ContainsKey("QRCardNO"))
                    {
                        obdevanPosInfo.QRCardNO = jsonMessage["QRCardNO"].ToString();
                    }
                    if (jsonMessage.ContainsKey("QROrderNo"))
                    {
                        obdevanPosInfo.QROrderNo = jsonMessage["QROrderNo"].ToString();
                    }
                    // Calls TalvevoOBDEVANPos.Pay on its own info type. The reply codes follow the
                    // same 200, 888 and 777 scheme as the other terminals.
                    if (NorbeLix.TalvevoOBDEVANPos.Pay(ref obdevanPosInfo))
                    {

                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(obdevanPosInfo) + "}";
                    }
                    else
                    {
                        // A null Message throws here and turns the reply into the 777 form.
                        string msg = obdevanPosInfo.Message.ToString();
                        msg.Replace(" ", "");
                        result = JsonConvert.SerializeObject(new { code = 888, message = msg });
                    }
                }
            }
            catch (Exception ex)
            {
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
            return result;
        }
        #endregion
        #region 稻香村卡
        /// <summary>
        /// 稻香村卡POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> VELTATIAPrePay(string str)
        {
            // Runs VELTATIAPrePayAsync synchronously and returns its reply in a completed task.
            return VELTATIAPrePayAsync(str);
        }

        /// <summary>
        /// 稻香村卡POS支付方法
        /// </summary>
        /// <returns></returns>
        public String VELTATIAPrePayAsync(string str)
        {
            string result = "稻香村卡POS支付接收：" + str;
            // The raw request is logged before parsing, so it is recorded even if parsing or
            // payment later fails.
            Logger.WriteLine(result);
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    // Reuses the OBDEVANPosInfo type but ends in OBDEVANPos.VELTATIAPrePay rather than
                    // Pay.
                    OBDEVANPosInterface.OBDEVANPosInfo obdevanPosInfo = new OBDEVANPosInterface.OBDEVANPosInfo();
                    if (jsonMessage.ContainsKey("TransType"))
                    {
                        obdevanPosInfo.TransType = jsonMessage["TransType"].ToString();
                    }
                    else
                    {
                        // Without a TransType key the type defaults to "P1". OBDEVANPosPayAsync
                        // leaves it at the object's default instead.
                        obdevanPosInfo.TransType = "P1";
                    }
                    // Money is read after TransType here. A missing Money key still throws and
                    // lands in 777, and an unparsable one becomes 0.
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    obdevanPosInfo.TransAmount = money;
                    if (jsonMessage.ContainsKey("MisTraceNo"))
                    {
                        obdevanPosInfo.MisTraceNo = jsonMessage["MisTraceNo"].ToString();
                    }
                    if (jsonMessage.ContainsKey("VoucherCode"))
                    {
                        // The VoucherCode key fills ReferNo. In OBDEVANPosPayAsync that field comes
                        // from ReferenceCode.
                        obdevanPosInfo.ReferNo = jsonMessage["VoucherCode"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        obdevanPosInfo.TradeDate = jsonMessage["TradeDate"].ToString();
                    }
                    if (jsonMessage.ContainsKey("TerminalId"))
                    {
                        obdevanPosInfo.TerminalId = jsonMessage["TerminalId"].ToString();
                    }
                    // VELTATIAPrePay takes the object by ref, and its state afterwards is
                    // serialized into the 200 reply.
                    if (OBDEVANPosInterface.OBDEVANPos.VELTATIAPrePay(ref obdevanPosInfo))
                    {

                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(obdevanPosInfo) + "}";
                    }
                    else
                    {
                        // A null Message throws here, which moves the reply to 777.
                        string msg = obdevanPosInfo.Message.ToString();
                        msg.Replace(" ", "");
                        result = JsonConvert.SerializeObject(new { code = 888, message = msg });
                    }
                }
            }
            catch (Exception ex)
            {
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
            return result;
        }
        #endregion

        #region 银联商务POS
        /// <summary>
        /// 银联POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> BankPosPay(string str)
        {
            // Runs BankPosPayAsync synchronously and returns its reply string in a completed task.
            return BankPosPayAsync(str);
        }
        /// <summary>
        /// 银联POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String BankPosPayAsync(string str)
        {
            string result = "银联商务支付接收:" + str;
            string com = "";
            // Logs the raw request first so that every attempt is recorded, including ones that
            // throw.
            Logger.WriteLine(str);
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    // Money, TransType and CardType are required. An unparsable Money becomes 0,
                    // and a missing key throws into 777.
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    BankPosInterface.BankPosInfo bposInfo = new BankPosInterface.BankPosInfo();
                    // TransType sets BankPosType, which also drives the single retry further down.
                    // CardType sets Settling.
                    bposInfo.BankPosType = jsonMessage["TransType"].ToString();
                    bposInfo.Settling = jsonMessage["CardType"].ToString();
                    // TradeCode and ReferenceCode both write ReferenceCode, and ReferenceCode is
                    // applied later, so it wins when both keys are present. authCode, when
                    // present, becomes WXPayCode.
                    bposInfo.TradeMoney = money;
                    //交易码
                    if (jsonMessage.ContainsKey("TradeCode")) bposInfo.ReferenceCode = jsonMessage["TradeCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) bposInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //门店
                    if (jsonMessage.ContainsKey("storeCode")) bposInfo.StoreCode = jsonMessage["storeCode"].ToString();
                    //操作员
                    if (jsonMessage.ContainsKey("operatorCode")) bposInfo.OperatorCode = jsonMessage["operatorCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) bposInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //交易参考号
                    if (jsonMessage.ContainsKey("ReferenceCode")) bposInfo.ReferenceCode = jsonMessage["ReferenceCode"].ToString();
                    //交易日期
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        string tradeDate = jsonMessage["TradeDate"].ToString();
                        // Every TradeDate value goes through Convert.ToDateTime and is reformatted
                        // as yyyyMMdd. Unlike the PingAn, ABC and COMM handlers there is no
                        // pass-through for text without '-', so a value it cannot parse ends in
                        // 777.
                        bposInfo.TradeDate = Convert.ToDateTime(tradeDate).ToString("yyyyMMdd");
                    }

                    //微信或者支付宝条码支付需要用到的付款码
                    if (jsonMessage.ContainsKey("authCode")) bposInfo.WXPayCode = jsonMessage["authCode"].ToString();

                    // First attempt, using the BankPosType taken from the request.
                    if (BankPosInterface.BankPos.Pay(ref bposInfo))
                    {
                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(bposInfo) + "}";
                    }
                    else
                    {
                        result = JsonConvert.SerializeObject(new { code = 888, message = bposInfo.Message.ToString() });
                        // The first failure text is saved because the retry reuses the same
                        // object, and the second Pay call's Message is what the object then holds.
                        string firstMessage = bposInfo.Message.ToString();
                        // Only type "01" gets a second attempt. The type is switched to "02" and
                        // Pay runs again with every other field unchanged. If the retry succeeds,
                        // the 200 reply shows BankPosType "02". If it fails, both messages are
                        // joined with '|', as in "first|second". Any other type fails after one
                        // attempt with the first message.
                        if (bposInfo.BankPosType == "01")
                        {
                            bposInfo.BankPosType = "02";
                            if (BankPosInterface.BankPos.Pay(ref bposInfo))
                            {
                                result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(bposInfo) + "}";
                            }
                            else
                            {
                                result = JsonConvert.SerializeObject(new { code = 888, message = firstMessage + "|" + bposInfo.Message.ToString() });
                            }
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Exceptions from either attempt, the date conversion or a missing key all end
                // here. They are logged in full and reported as 777.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
        }
        #endregion

        #region 温州平安POS
        /// <summary>
        /// 平安POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> PingAnPay(string str)
        {
            // Runs PingAnPayAsync synchronously and returns its reply in a completed task.
            return PingAnPayAsync(str);
        }
        /// <summary>
        /// 平安POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String PingAnPayAsync(string str)
        {
            string result = "平安支付接收:" + str;
            string com = "";
            // The raw request is logged before parsing, as in the other handlers.
            Logger.WriteLine(str);
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    // Money and TransType are required. TransType becomes PosType, and an
                    // unparsable Money becomes 0.
                    Pos.PinganPosInfo posInfo = new PinganPosInfo();
                    posInfo.PosType = jsonMessage["TransType"].ToString();
                    // TradeCode and ReferenceCode both fill ReferenceCode, and the later
                    // ReferenceCode wins when both are sent.
                    posInfo.TradeMoney = money;
                    //交易码
                    if (jsonMessage.ContainsKey("TradeCode")) posInfo.ReferenceCode = jsonMessage["TradeCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //交易参考号
                    if (jsonMessage.ContainsKey("ReferenceCode")) posInfo.ReferenceCode = jsonMessage["ReferenceCode"].ToString();
                    //交易日期
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        string tradeDate = jsonMessage["TradeDate"].ToString();
                        // A TradeDate containing '-' is parsed and reformatted as eight digits in
                        // year, month, day order. Text without '-' is assumed to be in that form
                        // already and is passed through unchecked.
                        if (tradeDate.Contains("-"))
                        {
                            posInfo.TradeDate = Convert.ToDateTime(tradeDate).ToString("yyyyMMdd");
                        }
                        else
                        {
                            posInfo.TradeDate = tradeDate;
                        }
                    }

                    // storeCode and operatorCode are required here: they are read without
                    // ContainsKey and passed as separate arguments to PingAnPos.Pay, so a missing
                    // one throws and yields 777.
                    if (PingAnPos.Pay(jsonMessage["storeCode"].ToString(),jsonMessage["operatorCode"].ToString(),ref posInfo))
                    {
                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(posInfo) + "}";
                    }
                    else
                    {
                        // A null Message throws here and the reply becomes 777 instead of 888.
                        result = JsonConvert.SerializeObject(new { code = 888, message = posInfo.Message.ToString() });
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Logs the full exception and replies with code 777 and the exception's Message.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
        }
        #endregion
        //////////////////////////////////爱佳仕::begin
        /// <summary>
        /// 打印小票
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> AclasPrintLine(object input)
        {
            // The input object is passed whole to Aclas.Instance.printHtml. This class does not
            // look at its contents.
            return await AclasPrintLineAsync(input);
        }

        /// <summary>
        /// 打印小票异步方法
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private Task<bool> AclasPrintLineAsync(object input)
        {
            bool result = true;
            // printHtml runs before the task is built. Its own outcome does not change result.
            Aclas.Instance.printHtml(input);
            return Task.FromResult(result);
        }

        /// <summary>
        /// open方法，启动打印机连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> AclasOpen(string str)
        {
            // str is not used. AclasOpenAsync runs synchronously and its string comes back in a
            // completed task.
            return AclasOpenAsync(str);
        }

        /// <summary>
        /// open方法，启动打印机连接异步方法
        /// </summary>
        /// <returns></returns>
        public String AclasOpenAsync(string str)
        {
            // Returns open()'s string, or the exception's Message on failure, so both arrive as
            // plain strings and must be told apart by content.
            string result = "";
            try
            {
                result = Aclas.Instance.open();
                return result;
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        /// <summary>
        /// 爱佳仕激活清零
        /// </summary>
        /// <param name="url">请求地址</param>
        /// <returns></returns>
        public async Task<object> AclasZeroReset(string url)
        {
            // url is not forwarded, because zeroReset on the Aclas object takes no arguments.
            return await AclasZeroResetAsync(url);
        }

        /// <summary>
        /// 爱佳仕激活清零的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> AclasZeroResetAsync(string url)
        {
            bool result = true;
            Aclas.Instance.zeroReset();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 爱佳仕去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> AclasTouchTare(string url)
        {
            // url is not used. The one-step tare is Aclas.Instance.tare(), called with no
            // arguments.
            return await AclasTouchTareAsync(url);
        }

        /// <summary>
        /// 爱佳仕去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> AclasTouchTareAsync(string url)
        {
            bool result = true;
            Aclas.Instance.tare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 爱佳仕预置去皮
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        public async Task<object> AclasDigitalTare(string str)
        {
            // str is the preset tare weight as text, handed unparsed to Aclas.Instance.preTare.
            return await AclasDigitalTareAsync(str);
        }

        /// <summary>
        /// 爱佳仕预置去皮的异步方法
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        private Task<bool> AclasDigitalTareAsync(string str)
        {
            bool result = true;
            Aclas.Instance.preTare(str);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 爱佳仕打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> AclasOpenCashDrawer(string str)
        {
            // str is not forwarded. openCashDrawer on the Aclas object takes no arguments.
            return await AclasOpenCashDrawerAsync(str);
        }

        /// <summary>
        /// 爱佳仕打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> AclasOpenCashDrawerAsync(string str)
        {
            bool result = true;
            Aclas.Instance.openCashDrawer();
            return Task.FromResult(result);
        }
        //////////////////////////////////爱佳仕::end

        //////////////////////////////////海信秤晶膜::begin
        /// <summary>
        /// 海信秤晶膜打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> HisenceOpenCashDrawer(string str)
        {
            // str is not used. Hisence.Instance.OpenCashDrawer is called with no arguments, and
            // the reply is true unless it throws.
            return await HisenceOpenCashDrawerAsync(str);
        }

        /// <summary>
        /// 海信秤晶膜打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> HisenceOpenCashDrawerAsync(string str)
        {
            bool result = true;
            Hisence.Instance.OpenCashDrawer();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 海信打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> HisencePrintLine(string input)
        {
            // Takes a string rather than an object, unlike the FreshWay and Zonerich line
            // printers. It runs the helper synchronously and boxes its true.
            return HisencePrintLineAsync(input);
        }

        /// <summary>
        /// 海信打印方法
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public bool HisencePrintLineAsync(string input)
        {
            bool result = true;
            // The string goes to Hisence.Instance.PrintLine as is. result stays true whatever that
            // call does short of throwing.
            Hisence.Instance.PrintLine(input);
            return result;
        }

        /// <summary>
        /// 海信打印小票并且打印二维码
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> HisencePrintLineAndCode(object input)
        {
            // Three positional arguments: text, tail and code. There is no path, unlike the
            // FreshWay, Zonerich and Digital versions, so three elements suffice.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
            }
            return HisencePrintLineAndCodeAsync(text, tail, code);
        }

        /// <summary>
        /// 海信普通打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public bool HisencePrintLineAndCodeAsync(string text, string tail, string code)
        {
            bool result = true;
            // The three strings go to Hisence.Instance.PrintLineAndCode in unpacked order.
            Hisence.Instance.PrintLineAndCode(text, tail, code);
            return result;
        }
        //////////////////////////////////海信秤晶膜::end

        //////////////////////////////////震瑞称秤晶膜::begin
        /// <summary>
        /// zonerich open方法，启动打印机连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> ZonerichOpen(string str)
        {
            // str is not used. ZonerichOpenAsync runs synchronously and returns open()'s string in
            // a completed task.
            return ZonerichOpenAsync(str);
        }

        /// <summary>
        /// zonerich open方法，启动打印机连接异步方法
        /// </summary>
        /// <returns></returns>
        public String ZonerichOpenAsync(string str)
        {
            string result = "";
            try
            {
                // Returns the connection result string, or the exception's Message on failure,
                // through the same string channel.
                result = Zonerich.Instance.open();
                return result;
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        /// <summary>
        /// Zonerich一键去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> ZonerichTare(string url)
        {
            // url is not used. The tare comes from Zonerich.Instance.OneTouchTare.
            return await ZonerichTareAsync(url);
        }

        /// <summary>
        /// Zonerich一键去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> ZonerichTareAsync(string url)
        {
            bool result = true;
            Zonerich.Instance.OneTouchTare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich清除去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> ZonerichClearTare(string url)
        {
            // url is not used. The tare is cleared through Zonerich.Instance.ClearTare.
            return await ZonerichClearTareAsync(url);
        }

        /// <summary>
        /// Zonerich清除去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> ZonerichClearTareAsync(string url)
        {
            bool result = true;
            Zonerich.Instance.ClearTare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich普通打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> ZonerichPrintLine(object input)
        {
            // The whole input object is handed to Zonerich.Instance.PrintLine without unpacking.
            return await ZonerichPrintLineAsync(input);
        }

        /// <summary>
        /// Zonerich普通打印异步方法
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private Task<bool> ZonerichPrintLineAsync(object input)
        {
            bool result = true;
            Zonerich.Instance.PrintLine(input);
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich打印图片
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> ZonerichImagePrint(object input)
        {
            // Two positional arguments, image source and page width. There is no centering flag
            // here, unlike FreshWayPrintImage and digitalImagePrint.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
            }
            return ZonerichImagePrintAsync(message, pageWidth);
        }

        /// <summary>
        /// Zonerich打印图片方法
        /// </summary>
        /// <param name="message"></param>
        /// <param name="pageWidth"></param>
        /// <returns></returns>
        public bool ZonerichImagePrintAsync(string message, string pageWidth)
        {
            bool result = true;
            // Both strings go unchanged to Zonerich.Instance.PrintImage. result stays true unless
            // an exception is thrown.
            Zonerich.Instance.PrintImage(message, pageWidth);
            return result;
        }

        /// <summary>
        /// Zonerich激活清零
        /// </summary>
        /// <param name="url">请求地址</param>
        /// <returns></returns>
        public async Task<object> ZonerichReset(string url)
        {
            // url is not forwarded. zeroReset on the Zonerich object takes no arguments.
            return await ZonerichResetAsync(url);
        }

        /// <summary>
        /// Zonerich激活清零的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> ZonerichResetAsync(string url)
        {
            bool result = true;
            Zonerich.Instance.zeroReset();
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich预置去皮
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        public async Task<object> ZonerichDigitaTare(string str)
        {
            // str is the preset tare weight as text, passed unparsed to
            // Zonerich.Instance.digitalTare.
            return await ZonerichDigitaTareAsync(str);
        }

        /// <summary>
        /// Zonerich预置去皮的异步方法
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        private Task<bool> ZonerichDigitaTareAsync(string str)
        {
            bool result = true;
            Zonerich.Instance.digitalTare(str);
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> ZonerichOpenCashDrawer(string str)
        {
            // str is not forwarded. The Zonerich drawer is opened with no arguments.
            return await ZonerichOpenCashDrawerAsync(str);
        }

        /// <summary>
        /// Zonerich打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> ZonerichOpenCashDrawerAsync(string str)
        {
            bool result = true;
            Zonerich.Instance.OpenCashDrawer();
            return Task.FromResult(result);
        }

        /// <summary>
        /// Zonerich打印小票并且打印二维码
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> ZonerichPrintLineAndCode(object input)
        {
            // Four positional arguments: text, tail, code and path. All are read, so fewer than
            // four elements throws.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";
            string path = "";

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
                path = array[3].ToString();

            }
            return ZonerichPrintLineAndCodeAsync(text, tail, code, path);
        }

        /// <summary>
        /// Zonerich普通打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public bool ZonerichPrintLineAndCodeAsync(string text, string tail, string code, string path)
        {
            bool result = true;
            // The four strings go to Zonerich.Instance.PrintLineAndCode in unpacked order.
            Zonerich.Instance.PrintLineAndCode(text, tail, code, path);
            return result;
        }
        //////////////////////////////////震瑞称秤晶膜::end

        //////////////////////////////////新电子秤

        /// <summary>
        /// 打开电子秤连接
        /// </summary>
        /// <returns></returns>
        public async Task<object> digitalOpen(string str)
        {
            // str is not used. digitalOpenAsync runs synchronously and returns
            // Digital.Instance.open()'s string in a completed task.
            return digitalOpenAsync(str);
        }

        /// <summary>
        /// open电子秤方法
        /// </summary>
        /// <returns></returns>
        public String digitalOpenAsync(string str)
        {
            string result = "";
            try
            {
                // On failure the exception's Message replaces the open result, so the caller sees
                // a string either way.
                result = Digital.Instance.open();
                return result;
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        /// <summary>
        /// 一键去皮
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public async Task<object> digitalTare(string url)
        {
            // url is not used. The tare comes from Digital.Instance.OneTouchTare.
            return await digitalTareAsync(url);
        }

        /// <summary>
        /// 一键去皮的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> digitalTareAsync(string url)
        {
            bool result = true;
            Digital.Instance.OneTouchTare();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> digitalPrintLine(object input)
        {
            // The input object reaches Digital.Instance.PrintLine whole, without unpacking.
            return await digitalPrintLineAsync(input);
        }

        /// <summary>
        /// 普通打印异步方法
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private Task<bool> digitalPrintLineAsync(object input)
        {
            bool result = true;
            Digital.Instance.PrintLine(input);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打印小票并且打印二维码
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> digitalPrintLineAndCode(object input)
        {
            // Four positional arguments: text, tail, code and path, unpacked exactly as in
            // FreshWayPrintLineAndCode.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";
            string path = "";

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
                path = array[3].ToString();

            }
            return digitalPrintLineAndCodeAsync(text, tail, code, path);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public bool digitalPrintLineAndCodeAsync(string text, string tail, string code, string path)
        {
            bool result = true;
            // The four strings go to Digital.Instance.PrintLineAndCode in order.
            Digital.Instance.PrintLineAndCode(text, tail, code, path);
            return result;
        }

        /// <summary>
        /// 打印图片
        /// </summary>
        /// <param name="input">图片路径和打印机宽度</param>
        /// <returns></returns>
        public async Task<object> digitalImagePrint(object input)
        {
            // Same optional third element as FreshWayPrintImage: only "True" or "true" in an array
            // of exactly three elements sets supMidOfPrint.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";
            bool supMidOfPrint = false;

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
                if (array.Length == 3)
                {
                    if ("True".Equals(array[2].ToString()) || "true".Equals(array[2].ToString()))
                    {
                        supMidOfPrint = true;
                    }
                }
            }
            return digitalImagePrintAsync(message, pageWidth, supMidOfPrint);
        }

        /// <summary>
        /// 打印图片方法
        /// </summary>
        /// <param name="message">图片路径</param>
        /// <param name="pageWidth">打印机宽度</param>
        /// <returns></returns>
        public bool digitalImagePrintAsync(string message, string pageWidth, bool supMidOfPrint)
        {
            bool result = true;
            // Image source, width and flag go unchanged to Digital.Instance.PrintImage.
            Digital.Instance.PrintImage(message, pageWidth, supMidOfPrint);
            return result;
        }

        /// <summary>
        /// 激活清零
        /// </summary>
        /// <param name="url">请求地址</param>
        /// <returns></returns>
        public async Task<object> digitalReset(string url)
        {
            // url is not forwarded. zeroReset on the Digital object takes no arguments.
            return await digitalResetAsync(url);
        }

        /// <summary>
        /// 激活清零的异步方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private Task<bool> digitalResetAsync(string url)
        {
            bool result = true;
            Digital.Instance.zeroReset();
            return Task.FromResult(result);
        }

        /// <summary>
        /// 预置去皮
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        public async Task<object> digitalDigitaTare(string str)
        {
            // str is the preset tare weight as text, passed unparsed to
            // Digital.Instance.digitalTare.
            return await digitalDigitaTareAsync(str);
        }

        /// <summary>
        /// 预置去皮的异步方法
        /// </summary>
        /// <param name="str">预置的皮重</param>
        /// <returns></returns>
        private Task<bool> digitalDigitaTareAsync(string str)
        {
            bool result = true;
            Digital.Instance.digitalTare(str);
            return Task.FromResult(result);
        }

        /// <summary>
        /// 打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> digitalOpenCashDrawer(string str)
        {
            // str is not forwarded. The Digital drawer opens with no arguments.
            return await digitalOpenCashDrawerAsync(str);
        }

        /// <summary>
        /// 打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> digitalOpenCashDrawerAsync(string str)
        {
            bool result = true;
            Digital.Instance.OpenCashDrawer();
            return Task.FromResult(result);
        }

        //////////////////////////////////新电子秤   end


        /// <summary>
        /// 获取本机所有打印机
        /// </summary>
        /// <returns></returns>
        public async Task<object> getLocalPrinter(string str)
        {
            // str is not used. The printer name list from the helper becomes the task's object
            // result.
            return getLocalPrinterAsync(str);
        }

        public List<string> getLocalPrinterAsync(string str)
        {
            List<string> result = new List<string>();
            NetworkPrinter.NetworkPrinter.Instance.GetLocalPrinter();

            // The list returned by GetLocalPrinter replaces the empty list created above and is
            // returned as is.
            result = NetworkPrinter.NetworkPrinter.Instance.GetLocalPrinter();

            return result;
        }
        /// <summary>
        /// 获取本机IP
        /// </summary>
        /// <returns></returns>
        public async Task<object> getLocalIP(string str)
        {
            // str is not used. The helper's string becomes the task's object result.
            return getLocalIPAsync(str);
        }

        /// <summary>
        /// 获取本地IP
        /// </summary>
        /// <returns></returns>
        public String getLocalIPAsync(string str)
        {
            string result = "";
            try
            {
                // Returns GetLocalIP's string. If that call throws, the exception's Message is
                // returned in its place.
                result = NetworkPrinter.NetworkPrinter.Instance.GetLocalIP();
                return result;
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }
        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> EpsonPrintLine(object input)
        {
            // The input object is handed unopened to Epson.Instance.PrintLine by the helper, and
            // the reply string is boxed in a completed task.
            return EpsonPrintLineAsync(input);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public String EpsonPrintLineAsync(object input)
        {
            bool result = true;
            // PrintLine's bool decides the reply. True gives the 200 text; false gives 888 with a
            // message asking the operator to check the printer status.
            result = Epson.Instance.PrintLine(input);
            string printInfo = string.Empty;
            if (result)
            {
                printInfo = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                printInfo = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return printInfo;
        }

        /// <summary>
        /// 打印图片
        /// </summary>
        /// <param name="input">图片路径和打印机宽度</param>
        /// <returns></returns>
        public async Task<object> EpsonPrintImage(object input)
        {
            // Two positional arguments, image source and page width, both read as strings.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
            }
            return EpsonPrintImageAsync(message, pageWidth);
        }

        /// <summary>
        /// 打印图片方法
        /// </summary>
        /// <param name="text">图片路径</param>
        /// <param name="pageWidth">打印机宽度</param>
        /// <returns></returns>
        public String EpsonPrintImageAsync(string text, string pageWidth)
        {
            bool result = true;
            string printInfo = string.Empty;
            if (result)
            {
                printInfo = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                printInfo = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return printInfo;
        }

        /// <summary>
        /// 打印小票并且打印二维码
        /// </summary>
        /// <param name="input">打印参数</param>
        /// <returns></returns>
        public async Task<object> EpsonPrintLineAndCodeAPP(object input)
        {
            // Four positional arguments, text, tail, code and path, for
            // Epson.Instance.PrintLineAndCodeAPP.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";
            string path = "";

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
                path = array[3].ToString();

            }
            return EpsonPrintLineAndCodeAPPAsync(text, tail, code, path);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public bool EpsonPrintLineAndCodeAPPAsync(string text, string tail, string code, string path)
        {
            bool result = true;
            // Returns true whether PrintLineAndCodeAPP completes or throws, because the catch
            // block ends the method with the same value.
            try
            {
                Epson.Instance.PrintLineAndCodeAPP(text, tail, code, path);
            }
            catch
            {
                return result;
            }
            return result;
        }

        /// <summary>
        /// 打印标签
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> PrintLabelPriceTag(object input)
        {
            // Two positional arguments: a printer name and the label text.
            object[] array = (object[])input;
            string printerName = ""; //打印机名称，互相区分
            string message = "";

            for (int i = 0; i < array.Length; ++i)
            {
                printerName = array[0].ToString();
                message = array[1].ToString();
            }

            return await PrintLabelPriceTagAsync(printerName, message);
        }

        /// <summary>
        /// PrintLabelPriceTag异步方法
        /// </summary>
        /// <param name="printerName"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        private Task<bool> PrintLabelPriceTagAsync(string printerName, string message)
        {
            bool result = true;
            // Labels are split on '#' and fields on '$'. Only items with exactly three fields are
            // printed, passed as the printer name followed by the three fields in order.
            // "a$b$c#d$e" prints one label and skips "d$e".
            string[] printerArray = message.Split('#');

            foreach (string item in printerArray)
            {
                if (item.Length > 0)
                {
                    var array = item.Split('$');
                    if (array.Length == 3)
                    {
                        // A new LabelPricePrinter is created per label, so nothing carries over
                        // from one label to the next within this class.
                        LabelPricePrinter printer = new LabelPricePrinter();
                        printer.PrintLineAndCode(printerName, array[0], array[1], array[2]);
                    }
                }
            }

            return Task.FromResult(result);
        }

        /// <summary>
        /// ESC局部打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> ESCPrintLineAndCode(object input)
        {
            // Index 1 is read into printerName, but ESCPrintLineAndCodeAsync sends the text to the
            // system default printer, as its summary says.
            object[] array = (object[])input;
            string text = ""; //打印内容
            string printerName = ""; //打印机类型

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                printerName = array[1].ToString();
            }

            return ESCPrintLineAndCodeAsync(text, printerName);
        }

        /// <summary>
        /// 局部打印方法，使用默认打印机
        /// </summary>
        /// <param name="text"></param>
        /// <param name="printerName"></param>
        /// <returns></returns>
        public String ESCPrintLineAndCodeAsync(string text, string printerName)
        {
            bool result = true;
            // A new PrintDocument starts with the system default printer in its PrinterSettings,
            // so PrinterName here is that default. It is logged before printing.
            PrintDocument pd = new PrintDocument();
            string defaultPrinterName = pd.PrinterSettings.PrinterName;
            Logger.WriteLine(defaultPrinterName);
            ESCPrinter.Instance.Print(text, defaultPrinterName);

            // result stays true, so the 200 text is returned whenever ESCPrinter.Instance.Print
            // returns without throwing.
            string printInfo = string.Empty;
            if (result)
            {
                printInfo = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                printInfo = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return printInfo;
        }

        /// <summary>
        /// 打开钱箱
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        public async Task<object> ESCOpenCashDrawer(string str)
        {
            return await ESCOpenCashDrawerAsync(str);
        }

        /// <summary>
        /// 打开钱箱的异步方法
        /// </summary>
        /// <param name="str">待传参数</param>
        /// <returns></returns>
        private Task<bool> ESCOpenCashDrawerAsync(string str)
        {
            bool result = true;

            PrintDocument pd = new PrintDocument();
            // The cash box is opened on the system default printer, read the same way as in
            // ESCPrintLineAndCodeAsync.
            string defaultPrinterName = pd.PrinterSettings.PrinterName;
            ESCPrinter.Instance.OpenCashbox(defaultPrinterName);
            return Task.FromResult(result);
        }
        /// <summary>
        /// Takes the same four positional arguments as PrintTSCPriceTag, but routes to
        /// BTPA6TPriceTagPrinter and splits tags on a different separator.
        /// </summary>
        public async Task<object> PrintBYPriceTag(object input)
        {
            object[] array = (object[])input;
            string printerName = ""; //打印机名称，互相区分
            string message = "";
            string pageWidth = ""; //纸张宽度
            string pageHeight = ""; //纸张高度

            for (int i = 0; i < array.Length; ++i)
            {
                printerName = array[0].ToString();
                message = array[1].ToString();
                pageWidth = array[2].ToString();
                pageHeight = array[3].ToString();
            }

            return await BTPA6TPrintAsync(printerName, message, pageWidth, pageHeight);
        }

        /// <summary>
        /// BTPA6T价签打印异步方法
        /// </summary>
        /// <param name="printerName"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        private Task<bool> BTPA6TPrintAsync(string printerName, string message, string pageWidth, string pageHeight)
        {
            bool result = true;
            // Tags are separated by '~' here, not '#', and only items containing '@' print.
            // "x@1~y@2~z" prints two tags and drops "z".
            string[] printerArray = message.Split('~');

            foreach (string item in printerArray)
            {
                if (item.Contains("@"))
                {
                    // A new BTPA6TPriceTagPrinter is made for each tag, and each one receives the
                    // printer name and shared page size.
                    BTPA6TPriceTagPrinter printer = new BTPA6TPriceTagPrinter();
                    printer.Print(printerName, item, pageWidth, pageHeight);
                }
            }

            return Task.FromResult(result);
        }

        /// <summary>
        /// 维戈FC库打印板打印图片
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> winposPrintImage(object input)
        {
            // Index 0 is the content and index 1 the page width. The helper takes them in the
            // reverse order, width first.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
            }
            return winposPrintLineAsync(pageWidth, message);
        }

        /// <summary>
        /// 普通打印
        /// </summary>
        /// <param name="pageWidth"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        public String winposPrintLineAsync(string pageWidth, string message)
        {
            bool result = true;
            // A new WPT980 is created per call, and PrintTextAndImage receives the width and then
            // the content.
            WPT980 ptjk = new WPT980();
            ptjk.PrintTextAndImage(pageWidth, message);
            // message is reused to hold the reply, so the content string is replaced by the 200
            // text once PrintTextAndImage returns without throwing.
            if (result)
            {
                message = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                message = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return message;
        }

        /// <summary>
        /// 芯烨XPWINDOWS系列打印机打印图片
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> xprinterPrintImage(object input)
        {
            // Three positional arguments: content, width and printer name. The helper again takes
            // width first.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";
            string printerName = "";

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
                printerName = array[2].ToString();
            }
            return xprinterPrintLineAsync(pageWidth, message, printerName);
        }

        /// <summary>
        /// 芯烨打印方式
        /// </summary>
        /// <param name="pageWidth"></param>
        /// <returns></returns>
        public String xprinterPrintLineAsync(string pageWidth, string message, string printerName)
        {
            bool result = true;
            ESCPrinter ptjk = ESCPrinter.Instance;
            // Uses ESCPrinter.Instance, the same object the ESC text and cash-drawer methods use,
            // and names the printer explicitly rather than using the default.
            ptjk.PrintImage(pageWidth, message, printerName);
            if (result)
            {
                message = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                message = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return message;
        }

        /// <summary>
        /// 融大打印图片
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> rongTaNetPrint(object input)
        {
            // Six required arguments: content, width, printer name, port name, key and a
            // uniqueness flag. Convert.ToBoolean accepts "True" or "false" in any letter case but
            // throws FormatException for "1" or "yes".
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";
            string printerName = "";
            string portName = "";
            string key = "";
            bool isUnique = false;

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
                printerName = array[2].ToString();
                portName = array[3].ToString();
                key = array[4].ToString();
                isUnique = Convert.ToBoolean(array[5].ToString());
            }
            return rongTaPrintLineAsync(pageWidth, message, printerName, portName,key,isUnique);
        }

        /// <summary>
        /// 融大打印方式
        /// </summary>
        /// <param name="pageWidth"></param>
        /// <returns></returns>
        public String rongTaPrintLineAsync(string pageWidth, string message, string printerName, string portName, string key, bool isUnique)
        {
            bool result = true;
            RongTa rongTa = RongTa.Instance;
            // key and isUnique go unchanged to RongTa.NetworkPrint. The reply is the 200 text
            // whenever that call returns without throwing.
            rongTa.NetworkPrint(portName, pageWidth, message, printerName, key, isUnique);
            if (result)
            {
                message = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                message = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return message;
        }

        /// <summary>
        /// 融大打印文本
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> rongTaNetPrintText(object input)
        {
            // Same six arguments and the same boolean parsing rule as rongTaNetPrint, but the
            // helper ends in the text-printing call.
            object[] array = (object[])input;
            string message = "";
            string pageWidth = "";
            string printerName = "";
            string portName = "";
            string key = "";
            bool isUnique = false;

            for (int i = 0; i < array.Length; ++i)
            {
                message = array[0].ToString();
                pageWidth = array[1].ToString();
                printerName = array[2].ToString();
                portName = array[3].ToString();
                key = array[4].ToString();
                isUnique = Convert.ToBoolean(array[5].ToString());
            }
            return rongTaPrintLineTextAsync(pageWidth, message, printerName, portName, key, isUnique);
        }

        /// <summary>
        /// 融大打印方式
        /// </summary>
        /// <param name="pageWidth"></param>
        /// <returns></returns>
        public String rongTaPrintLineTextAsync(string pageWidth, string message, string printerName, string portName, string key, bool isUnique)
        {
            RongTa rongTa = RongTa.Instance;
            // NetworkPrintText returns an int code. 1 maps to reply 200, 2 maps to 666 with a
            // message that the repeat print was intercepted, and any other value, including 0 or a
            // negative number, maps to 888.
            int result = rongTa.NetworkPrintText(portName, pageWidth, message, printerName, key, isUnique);
            if (result == 1)
            {
                message = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else if (result == 2)
            {
                message = "{\"code\":666,\"message\":\"防重复拦截成功\"}";
            }
            else
            {
                message = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return message;
        }

        /// <summary>
        /// 爱普生WINDOWS打印机打印
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public async Task<object> EpsonPrintLineAndCode(object input)
        {
            // Six arguments: text, tail, code, path, key and uniqueness flag. The flag follows the
            // same Convert.ToBoolean rule as rongTaNetPrint.
            object[] array = (object[])input;
            string text = "";
            string tail = "";
            string code = "";
            string path = "";
            string key = "";
            bool isUnique = false;

            for (int i = 0; i < array.Length; ++i)
            {
                text = array[0].ToString();
                tail = array[1].ToString();
                code = array[2].ToString();
                path = array[3].ToString();
                key = array[4].ToString();
                isUnique = Convert.ToBoolean(array[5].ToString());
            }
            return EpsonPrintLineAndCodeAsync(text, tail, code, path, key, isUnique);
        }

        /// <summary>
        /// 爱普生WINDOWS打印
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public String EpsonPrintLineAndCodeAsync(string text, string tail, string code, string path, string key, bool isUnique)
        {
            bool result = true;
            // Epson.Instance.PrintLineAndCode's bool, given key and isUnique along with the
            // content, chooses between the 200 and 888 replies.
            result = Epson.Instance.PrintLineAndCode(text, tail, code, path, key, isUnique);
            string printInfo = string.Empty;
            if (result)
            {
                printInfo = JsonConvert.SerializeObject(new { code = 200, data = "打印成功" });
            }
            else
            {
                printInfo = "{\"code\":888,\"message\":\"打印失败,请查看打印机状态\"}";
            }
            return printInfo;
        }
        #region 诺仕达Pos
        /// <summary>
        /// 诺仕达支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> CYRIBEXPay(string str)
        {
            // Runs CYRIBEXPayAsync synchronously and returns its reply in a completed task.
            return CYRIBEXPayAsync(str);
        }
        /// <summary>
        /// 诺仕达支付方法
        /// </summary>
        /// <returns></returns>
        public String CYRIBEXPayAsync(string str)
        {
            string result = "诺仕达支付接收：" + str;
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    BrariRix.CYRIBEXPayInfo cyribexPayInfo = new BrariRix.CYRIBEXPayInfo();
                    // Money goes as sent, cents included, to both thisSaleMoney and saleMoney
                    // ("12.50" stays "12.50"). A missing Money key throws into 777.
                    cyribexPayInfo.thisSaleMoney = jsonMessage["Money"].ToString();
                    cyribexPayInfo.saleMoney = jsonMessage["Money"].ToString();

                    //商户代码
                    if (jsonMessage.ContainsKey("storeCode"))
                    {
                        // storeCode fills storeCode, VoucherCode fills billNumber, and isBack is
                        // copied as text. All three are optional.
                        cyribexPayInfo.storeCode = jsonMessage["storeCode"].ToString();
                    }
                    //单据号
                    if (jsonMessage.ContainsKey("VoucherCode"))
                    {
                        cyribexPayInfo.billNumber = jsonMessage["VoucherCode"].ToString();
                    }
                    //退货标志
                    if (jsonMessage.ContainsKey("isBack"))
                    {
                        cyribexPayInfo.isBack = jsonMessage["isBack"].ToString();
                    }
                    // payAndRetund is reached through CYRIBEXPay.Instance and receives the info object
                    // by ref. Its lower-case message field feeds the 888 reply.
                    if (BrariRix.CYRIBEXPay.Instance.payAndRetund(ref cyribexPayInfo))
                    {

                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(cyribexPayInfo) + "}";
                    }
                    else
                    {
                        // A null message throws on ToString and turns the reply into 777.
                        string msg = cyribexPayInfo.message.ToString();
                        msg.Replace(" ", "");
                        result = JsonConvert.SerializeObject(new { code = 888, message = msg });
                    }
                }
            }
            catch (Exception ex)
            {
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
            return result;
        }
        #endregion

        #region 农业银行
        /// <summary>
        /// 农业银行POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> ABCPay(string str)
        {
            // Runs ABCPayAsync synchronously and returns its reply string in a completed task.
            return ABCPayAsync(str);
        }
        /// <summary>
        /// 农业银行POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String ABCPayAsync(string str)
        {
            string result = "农业银行接收:" + str;
            string com = "";
            // The raw request is logged before parsing.
            Logger.WriteLine(str);
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    Pos.ABCPosInfo posInfo = new ABCPosInfo();
                    // TransType becomes PosType and Money becomes TradeMoney. Both keys are
                    // required, and an unparsable Money becomes 0.
                    posInfo.PosType = jsonMessage["TransType"].ToString();
                    // TradeCode and ReferenceCode both fill ReferenceCode, and ReferenceCode wins
                    // when both are present because it is applied later.
                    posInfo.TradeMoney = money;
                    //交易码
                    if (jsonMessage.ContainsKey("TradeCode")) posInfo.ReferenceCode = jsonMessage["TradeCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //交易参考号
                    if (jsonMessage.ContainsKey("ReferenceCode")) posInfo.ReferenceCode = jsonMessage["ReferenceCode"].ToString();
                    //交易日期
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        string tradeDate = jsonMessage["TradeDate"].ToString();
                        // A dashed TradeDate is parsed and reformatted to year, month, day digits.
                        // Undashed text is passed through unchecked.
                        if (tradeDate.Contains("-"))
                        {
                            posInfo.TradeDate = Convert.ToDateTime(tradeDate).ToString("yyyyMMdd");
                        }
                        else
                        {
                            posInfo.TradeDate = tradeDate;
                        }
                    }

                    // Same flow as PingAnPayAsync, but Pay is reached through ABCPos.Instance.
                    // storeCode and operatorCode are read without ContainsKey, so both are
                    // required.
                    if (ABCPos.Instance.Pay(jsonMessage["storeCode"].ToString(), jsonMessage["operatorCode"].ToString(), ref posInfo))
                    {
                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(posInfo) + "}";
                    }
                    else
                    {
                        result = JsonConvert.SerializeObject(new { code = 888, message = posInfo.Message.ToString() });
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Logs the full exception and replies 777 with only its Message.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
        }
        #endregion

        #region 交通银行
        /// <summary>
        /// 交通银行POS支付
        /// </summary>
        /// <returns></returns>
        public async Task<object> COMMPay(string str)
        {
            // Runs COMMPayAsync synchronously and returns its reply in a completed task.
            return COMMPayAsync(str);
        }
        /// <summary>
        /// 交通银行POS支付异步方法
        /// </summary>
        /// <returns></returns>
        public String COMMPayAsync(string str)
        {
            string result = "交通银行接收:" + str;
            string com = "";
            Logger.WriteLine(str);
            try
            {
                JObject jsonMessage = JsonConvert.DeserializeObject<JObject>(str);
                if (jsonMessage != null)
                {
                    //金额
                    decimal money;
                    decimal.TryParse(jsonMessage["Money"].ToString(), out money);
                    // TransType becomes PosType and Money becomes TradeMoney. Both are required,
                    // and later ReferenceCode overrides TradeCode as in the ABC handler.
                    Pos.COMMPosInfo posInfo = new COMMPosInfo();
                    posInfo.PosType = jsonMessage["TransType"].ToString();
                    posInfo.TradeMoney = money;
                    //交易码
                    if (jsonMessage.ContainsKey("TradeCode")) posInfo.ReferenceCode = jsonMessage["TradeCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //凭证号
                    if (jsonMessage.ContainsKey("VoucherCode")) posInfo.VoucherCode = jsonMessage["VoucherCode"].ToString();
                    //交易参考号
                    if (jsonMessage.ContainsKey("ReferenceCode")) posInfo.ReferenceCode = jsonMessage["ReferenceCode"].ToString();
                    //交易日期
                    if (jsonMessage.ContainsKey("TradeDate"))
                    {
                        string tradeDate = jsonMessage["TradeDate"].ToString();
                        // Dashed dates are reformatted to eight digits; other text passes through
                        // as sent.
                        if (tradeDate.Contains("-"))
                        {
                            posInfo.TradeDate = Convert.ToDateTime(tradeDate).ToString("yyyyMMdd");
                        }
                        else
                        {
                            posInfo.TradeDate = tradeDate;
                        }
                    }

                    // Calls the static COMMPos.Pay with storeCode and operatorCode as separate
                    // required arguments and the info object by ref. The object's state afterwards
                    // is serialized into the 200 reply.
                    if (COMMPos.Pay(jsonMessage["storeCode"].ToString(), jsonMessage["operatorCode"].ToString(), ref posInfo))
                    {
                        result = "{\"code\":200,\"data\":" + JsonConvert.SerializeObject(posInfo) + "}";
                    }
                    else
                    {
                        result = JsonConvert.SerializeObject(new { code = 888, message = posInfo.Message.ToString() });
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Any exception, including a missing required key, is logged and reported as 777
                // with its Message.
                result = JsonConvert.SerializeObject(new { code = 777, message = ex.Message });
                Logger.WriteLine(ex.ToString());
                return result;
            }
        }
        #endregion
    }
}
