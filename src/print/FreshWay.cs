/*
 * Drives a scale and a printer through a native library loaded from a fixed absolute path, through
 * one shared instance created on first use. Weight reads decode a 32-byte buffer into JSON with
 * the same layout as Digital, but the non-success codes -1 and -2 map to distinct flags. The last
 * tare text read is kept in currentTare and passed back to the native tare-clearing and
 * tare-by-key calls, so those operations depend on an earlier read. Printing opens the printer,
 * sends each text line followed by a small spacer, sends BeginPrint codes around bitmaps and at
 * the end, and closes without a paper cut.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Web.Script.Serialization;

using System.Text;
using System.Drawing;
using Print;

namespace print 
{
    /// <summary>
    /// 电子秤类
    /// </summary>
    public class FreshWay
    {

        public delegate void handleShowWeight(byte[] bytes_weight);
        private static FreshWay instance;
        private Thread threadScale = null;
        private Boolean quitFlag = false;
        /// <summary>
        /// Holds the tare text from the last decoded buffer, initially "0". digitalTare,
        /// OneTouchTare and ClearTare pass it to the native library.
        /// </summary>
        private string currentTare = "0";

        /// <summary>
        /// This import is declared StdCall explicitly. The others leave the calling convention at
        /// its default, which is also StdCall on Windows.
        /// </summary>
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll",CharSet=CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        public static extern int read_standard_stdcall(byte[] str);

        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int OpenPrinter();
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int ClosePrinterEx();
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int PrintText(string str, int FontSize);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int PrintTextByPaperWidth(string str, int FontSize, int PaperWidth);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int OpenCashDrawerEx();
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int BeginPrint(int PrintType);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int send_zero();
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int send_pre_tare(string str);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int set_tare_bykey(string str);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        private static extern int PrintBitmapFile(string BmpFileName, int LabelAngle);
        [DllImport("C:\\iSmartSystem\\pos_ad_dll.dll", CharSet = CharSet.Ansi)]
        private static extern int clear_tare(string str);

        /// <summary>
        /// Creates the one instance on first access and returns it on every later access.
        /// </summary>
        public static FreshWay Instance
        {
            get 
            {
                if (instance == null)
                {
                    instance = new FreshWay();
                }
                return instance;
            }
        }

        private FreshWay() { }
        
        /// <summary>
        /// Reads the scale into a 32-byte buffer; decoding reads up to byte 15. A result of 0xF0 is
        /// decoded, -1 gives underOverFlowFg 1, -2 gives 2, and any other code is written into the
        /// JSON unchanged (for example, 7 gives "underOverFlowFg":7). Exceptions, including parse
        /// failures in getWeightData, give flag 1. Every fallback reports weight 0 and tare 0.
        /// </summary>
        private string getweight()
        {
            byte[] weigth = new byte[32];

            try
            {
                int result = read_standard_stdcall(weigth);

                if (result != 0xF0) 
                {
                    if (result == -1)
                    {
                        string szWeight = System.Text.Encoding.Default.GetString(weigth, 1, 7);
                        string szTare = System.Text.Encoding.Default.GetString(weigth, 9, 7);
                        szWeight = "UF";
                        return "{\"underOverFlowFg\":1,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
                    }
                    else if (result == -2)
                    {
                        string szWeight = System.Text.Encoding.Default.GetString(weigth, 1, 7);
                        string szTare = System.Text.Encoding.Default.GetString(weigth, 9, 7);
                        szWeight = "OF";
                        return "{\"underOverFlowFg\":2,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
                    }
                    else
                    {
                        return "{\"underOverFlowFg\":" + result + ",\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
                    }
                    
                }

                return getWeightData(weigth, result);
            }
            catch (Exception ex)
            {
                string temp = ex.Message;
                return "{\"underOverFlowFg\":1,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
            }
        }

        /// <summary>
        /// Uses the same layout as Digital: status bits in byte 0 (1 stable, 2 zero point, 4 tare),
        /// weight text in bytes 1-7 and tare text in bytes 9-15, read in the system ANSI code page.
        /// Example: status 0x03 with weight "  0.000" gives weight 0, stabilizeFg and zeroPointFg
        /// true, and tareFg false.
        /// </summary>
        public string getWeightData(byte[] bytes_weight, int result) 
        {
            string szWeight = System.Text.Encoding.Default.GetString(bytes_weight, 1, 7);
            string szTare = System.Text.Encoding.Default.GetString(bytes_weight, 9, 7);
            // currentTare is assigned before parsing, so even text that then fails to convert
            // becomes the tare sent by the tare methods.
            currentTare = szTare;
            Weight weight = new Weight();
            weight.weight = Convert.ToDouble(szWeight);
            weight.tare = Convert.ToDouble(szTare);
            weight.underOverFlowFg = result;
            byte weigthStatus = bytes_weight[0];
            // stabilizeFg
            if ((weigthStatus & 1) == 1) 
            {
                weight.stabilizeFg = true;
            }
            else 
            {
                weight.stabilizeFg = false;
            }
            // zeroPointFg
            if ((weigthStatus & 2) == 2)
            {
                weight.zeroPointFg = true;
            }
            else
            {
                weight.zeroPointFg = false;
            }
            // tareFg
            if ((weigthStatus & 4) == 4)
            {
                weight.tareFg = true;
            }
            else
            {
                weight.tareFg = false;
            }
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            string serializedStr = serializer.Serialize(weight);

            return serializedStr;
        }

        /// <summary>
        /// Polls every 300 ms until quitFlag is set. The JSON is discarded, so each successful poll
        /// only refreshes currentTare.
        /// </summary>
        public void WeightThread() 
        {
            while (!quitFlag)
            {
                getweight();
                Thread.Sleep(300);
            }
        }

        /// <summary>
        /// 读取电子秤的数据
        /// </summary>
        public string open()
        {
            return getweight();
        }

        /// <summary>
        /// 关闭电子秤的数据
        /// </summary>
        public void close()
        {
            // Raises quitFlag and joins the polling thread; does nothing when no thread is stored.
            if (threadScale != null)
            {
                quitFlag = true;
                threadScale.Join();
            }
        }

        /// <summary>
        /// Prints lines separated by '@', each followed by a size-8 spacer line. A size^text line
        /// has every '!' in its prefix replaced by a space, is raised to at least 10 and then
        /// increased by 14. So "!12^Item" prints at 26 and "3^Item" at 24, the same as a line
        /// without a prefix. A prefix that is not an integer throws FormatException. After the
        /// lines, BeginPrint codes 0, 4 and 8 are sent before closing, and the method always
        /// returns true.
        /// </summary>
        public Boolean PrintLine(object input)
        {
            OpenPrinter();
            // Any input that is not a string throws InvalidCastException here.
            string content = (string)input;

            string[] strCollections = content.Split('@');

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < strCollections.Length; i++)
            {
                string[] strPubValue = strCollections[i].ToString().Split('^');
                if (strPubValue.Length > 1)
                {
                    string outStrInfo = Common.getCorrectStr(strPubValue[1].ToString()) + "\r\n";
                    string valStr = strPubValue[0].ToString();
                    valStr = valStr.Replace('!', ' ');
                    int val = Convert.ToInt32(valStr);

                    if (val < 10)
                    {
                        val = 10;
                    }

                    val += 14;

                    ////文字与在下一行文字起始点的距离
                    PrintText(outStrInfo, val);
                    PrintText("    \r\n", 8);
                }
                else
                {
                    string outStrInfo = Common.getCorrectStr(strCollections[i].ToString()) + "\r\n";
                    PrintText(outStrInfo, 24);
                    PrintText("    \r\n", 8);
                }
            }
            //结束打印
            BeginPrint(0); // feed OK after transferring data
            BeginPrint(4); // switch to black mark mode
            BeginPrint(8);// calibrate

            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Renders message to an image file through ImagePrint and prints it with PrintBitmapFile
        /// at angle 0. BeginPrint(7) follows the bitmap, then four padding prints without line
        /// breaks, then codes 0 and 8 before closing.
        /// </summary>
        public Boolean PrintImage(string message, string pageWidth, Boolean supMidOfPrint)
        {
            OpenPrinter();

            ImagePrint img = new ImagePrint();

            string path = img.getPrintImageForFENTAREL(pageWidth, message, supMidOfPrint, 7, 0.2, 30, FontStyle.Bold);

            PrintBitmapFile(path, 0);

            //结束打印
            BeginPrint(7); // feed OK after transferring data

            //多留几行，不然不够
            PrintText("       ", 24);
            PrintText("       ", 24);
            PrintText("       ", 24);
            PrintText("       ", 24);

            BeginPrint(0); // feed OK after transferring data
            BeginPrint(8);// calibrate

            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Saves the QR code for code to path and waits 500 ms before opening the printer. It then
        /// sends two leading padding prints, the body lines of str, the QR bitmap framed by
        /// BeginPrint(0) and BeginPrint(7), and the footer lines of tail, each line followed by a
        /// size-8 spacer. Sizes follow the same +14 rule as PrintLine. Footer entries with blank
        /// text are skipped after their size is parsed, and a null tail throws at Trim. The job
        /// ends with codes 0, 4 and 8 and a close.
        /// </summary>
        public Boolean PrintLineAndCode(string str, string tail, string code, string path)
        {
            savebmp(code, path);
            Thread.Sleep(500);

            OpenPrinter();

            string[] strCollections = str.Split('@');
            
            StringBuilder sb = new StringBuilder();

            PrintText("    ", 24);
            PrintText("    ", 24);

            for (int i = 0; i < strCollections.Length; i++)
            {
                string[] strPubValue = strCollections[i].ToString().Split('^');
                if (strPubValue.Length > 1)
                {
                    string outStrInfo = Common.getCorrectStr(strPubValue[1].ToString()) + "\r\n";
                    string valStr = strPubValue[0].ToString();
                    valStr = valStr.Replace('!', ' ');
                    int val = Convert.ToInt32(valStr);

                    if (val < 10)
                    {
                        val = 10;
                    }

                    val += 14;

                    //文字与在下一行文字起始点的距离
                    PrintText(outStrInfo, val);
                    PrintText("    \r\n", 8);
                }
                else
                {
                    string outStrInfo = Common.getCorrectStr(strCollections[i].ToString()) + "\r\n";
                    PrintText(outStrInfo, 24);
                    PrintText("    \r\n", 8);
                }
            }

            BeginPrint(0);
            PrintBitmapFile(path, 0);
            BeginPrint(7);
            //页脚
            if (tail.Trim() != string.Empty)
            {
                string[] strCollectionsTail = tail.Split('@');
                for (int i = 0; i < strCollectionsTail.Length; i++)
                {
                    string[] strPubValue = strCollectionsTail[i].ToString().Split('^');
                    if (strPubValue.Length > 1)
                    {
                        string outStrInfo = Common.getCorrectStr(strPubValue[1].ToString()) + "\r\n";
                        string valStr = strPubValue[0].ToString();
                        valStr = valStr.Replace('!', ' ');
                        int val = Convert.ToInt32(valStr);

                        if (val < 10)
                        {
                            val = 10;
                        }

                        val += 14;

                        if (outStrInfo.Trim() != string.Empty)
                        {
                            PrintText(outStrInfo, val);
                            PrintText("    \r\n", 8);
                        }
                    }
                    else
                    {
                        string outStrInfo = Common.getCorrectStr(strCollectionsTail[i].ToString()) + "\r\n";
                        if (outStrInfo.Trim() != string.Empty)
                        {
                            PrintText(outStrInfo, 24);
                            PrintText("    \r\n", 8);
                        }
                    }
                }
            }

            //多留几行，不然不够
            PrintText("       ", 24);

            //结束打印
            BeginPrint(0); // feed OK after transferring data
            BeginPrint(4); // switch to black mark mode
            BeginPrint(8);// calibrate

            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Writes code as a 200 by 200 QR code BMP at path with ZXing, overwriting any existing
        /// file.
        /// </summary>
        public void savebmp(string code, string path)
        {
            ZXing.BarcodeWriter bw = new ZXing.BarcodeWriter();
            bw.Format = ZXing.BarcodeFormat.QR_CODE;
            bw.Options = new ZXing.Common.EncodingOptions()
            {
                Height = 200,
                Width = 200

            };
            Bitmap temp = bw.Write(code);
            temp.Save(path, System.Drawing.Imaging.ImageFormat.Bmp);
        }

        /// <summary>
        /// Loads the bitmap at bmppath and saves a copy using the BMP encoder with a ColorDepth
        /// parameter of 1, which asks for 1 bit per pixel. The copy goes to a fixed file name, not
        /// back to bmppath.
        /// </summary>
        public void GetBMP(string bmppath)
        {
            Bitmap bmp = new Bitmap(bmppath); System.Drawing.Imaging.ImageCodecInfo ici = GetEncoderInfo("image/bmp");
            System.Drawing.Imaging.Encoder e = System.Drawing.Imaging.Encoder.ColorDepth;
            System.Drawing.Imaging.EncoderParameter ep;
            System.Drawing.Imaging.EncoderParameters Paras = new System.Drawing.Imaging.EncoderParameters(1);
            ep = new System.Drawing.Imaging.EncoderParameter(e, (long)1);
            Paras = new System.Drawing.Imaging.EncoderParameters(1);
            

            ep = new System.Drawing.Imaging.EncoderParameter(e, (long)1);
            Paras.Param[0] = ep;
            bmp.Save( "D:qr4.bmp", ici, Paras);

        }

        /// <summary>
        /// Searches the installed GDI+ encoders one by one for an exact MIME type match, and
        /// returns null when none matches.
        /// </summary>
        private static System.Drawing.Imaging.ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            int j;
            System.Drawing.Imaging.ImageCodecInfo[] encoders;
            encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders();
            for (j = 0; j < encoders.Length; ++j)
            {
                if (encoders[j].MimeType == mimeType)
                    return encoders[j];
            }
            return null;
        }

        //归零
        public void zeroReset()
        {
            send_zero();
        }

        //去皮
        public Boolean digitalTare(string str)
        {
            // Clears the tare last read into currentTare, then sends str as the new preset tare.
            // Native results are ignored and true is always returned.
            clear_tare(currentTare);

            send_pre_tare(str);

            return true;
        }

        //一键去皮
        public Boolean OneTouchTare()
        {
            // Passes the last tare text read to set_tare_bykey; before any successful read, this
            // is "0".
            set_tare_bykey(currentTare);

            return true;
        }

        public Boolean OpenCashDrawer()
        {
            // The native result is discarded, so true is always returned.
            OpenCashDrawerEx();

            return true;
        }

        public Boolean ClearTare()
        {
            // Clears the tare using the last tare text read, and returns true regardless of the
            // native result.
            clear_tare(currentTare);
            return true;
        }


        /// <summary>
        /// Does no work and always returns true.
        /// </summary>
        public Boolean Test()
        {
           

            return true;
            
        }
    }

}
