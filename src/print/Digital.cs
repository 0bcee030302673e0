/*
 * Wraps a native point-of-sale library that drives both an electronic scale and a receipt printer,
 * through one shared instance created on first use. A weight read fills a byte buffer in native
 * code, getWeightData decodes it into a Weight object and serializes that to JSON, and any failure
 * gives a fixed fallback JSON string instead. Every printing method runs in the same order: open
 * the printer, send text lines or a bitmap, pad with blank lines, wait, cut the paper and close.
 * Text input is a list of lines separated by '@', and each line may start with a numeric size
 * followed by '^'.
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
    /// 数字秤体操作类
    /// </summary>
    public class Digital
    {
        public delegate void handleShowWeight(byte[] bytes_weight);
        private static Digital instance;
        private Thread threadScale = null;
        private Boolean quitFlag = false;
        /// <summary>
        /// Holds the tare text from bytes 9-15 of the last buffer that getWeightData decoded. It
        /// starts as "0" and is not changed by reads that return a fallback before decoding.
        /// </summary>
        private string currentTare = "0";

        /// <summary>
        /// Each native entry is declared twice. The second declaration binds the same export
        /// through EntryPoint under a _stdcall name, and both are declared Cdecl. getweight uses
        /// the alias, the text printing calls use the plain names, and bitmaps go through
        /// PrintBitmap_stdcall, which has no plain twin.
        /// </summary>
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int read_standard(byte[] sbweight);
        [DllImport("digital\\pos_ad_dll.dll", EntryPoint = "read_standard", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int read_standard_stdcall(byte[] sbweight);
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintText(string arg0, int arg1);
        [DllImport("digital\\pos_ad_dll.dll", EntryPoint = "PrintText", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintText_stdcall(string arg0, int arg1);
        [DllImport("digital\\pos_ad_dll.dll", EntryPoint = "PrintBitmap", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintBitmap_stdcall(string arg0);
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_zero();
        [DllImport("digital\\pos_ad_dll.dll", EntryPoint = "send_zero", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_zero_stdcall();
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_tare(string arg0);
        [DllImport("digital\\pos_ad_dll.dll", EntryPoint = "send_tare", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_tare_stdcall(string arg0);
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenCashDrawerEx();
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenPrinter();
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int ClosePrinterEx();
        [DllImport("digital\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int CutPaper();

        /// <summary>
        /// Creates the single instance on first access and returns that same object afterwards. The
        /// private constructor keeps callers from making others.
        /// </summary>
        public static Digital Instance
        {
            get 
            {
                if (instance == null)
                {
                    instance = new Digital();
                }
                return instance;
            }
        }

        private Digital() { }

        /// <summary>
        /// Reads the scale once into a 50-byte buffer. Only a native result of exactly 0xF0 leads
        /// to decoding. Any other code, or any exception (including a parse failure inside
        /// getWeightData), gives the same fixed JSON with underOverFlowFg 1 and weight 0.
        /// </summary>
        private string getweight()
        {
            byte[] weigth = new byte[50];

            try
            {
                int result = read_standard_stdcall(weigth);
   
                if (result != 0xF0) 
                {
                    return "{\"underOverFlowFg\":1,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
                }

                return getWeightData(weigth, result);
            }
            catch(Exception ex)
            {
                string temp = ex.Message;
                return "{\"underOverFlowFg\":1,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
            }
        }

        public string getWeightData(byte[] bytes_weight, int result) 
        {
            string szWeight = System.Text.Encoding.Default.GetString(bytes_weight, 1, 7);
            string szTare = System.Text.Encoding.Default.GetString(bytes_weight, 9, 7);
            currentTare = szTare;
            Weight weight = new Weight();
            weight.weight = Convert.ToDouble(szWeight);
            weight.tare = Convert.ToDouble(szTare);
            // When called from getweight this is always 0xF0 (240), because that is the only
            // result that reaches here.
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
        /// Polls the scale every 300 ms until quitFlag is set. Each JSON result is dropped, so the
        /// lasting effect of a poll is that successful reads refresh currentTare.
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
            // Raises quitFlag and blocks until the polling thread ends. When no thread is stored,
            // it returns without doing anything.
            if (threadScale != null)
            {
                quitFlag = true;
                threadScale.Join();
            }
        }

        /// <summary>
        /// Prints lines separated by '@'. A line of the form size^text has every '!' in its prefix
        /// turned into a space, is raised to at least 10 and then lowered by 1; lines without a
        /// prefix print at 10. Example: "!12^Total" becomes " 12", then 12, then 11, while "5^Tip"
        /// is raised to 10 and ends at 9. A prefix that is not an integer throws FormatException.
        /// The method always returns true, whatever the native calls return.
        /// </summary>
        public Boolean PrintLine(object input)
        {
            OpenPrinter();
            // The input must be a string; any other type throws InvalidCastException at this cast.
            string content = (string)input;

            string[] strCollections = content.Split('@');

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

                    val -= 1;

                    PrintText(outStrInfo, val);
                }
                else
                {
                    string outStrInfo = Common.getCorrectStr(strCollections[i].ToString()) + "\r\n";
                    PrintText(outStrInfo, 10);
                }
            }

            // Eight blank padding lines follow the content, then a 300 ms pause before the paper
            // is cut and the printer is closed.
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);

            Thread.Sleep(300);
            CutPaper();
            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Writes the QR code for code to the BMP file at path. It then prints the body lines of
        /// str, the QR bitmap, one blank line and the footer lines of tail, followed by padding, a
        /// cut and a close. Sizes follow the same rules as PrintLine. Footer entries whose text is
        /// blank are skipped, but their size prefix is parsed first, so a bad prefix still throws.
        /// </summary>
        public Boolean PrintLineAndCode(string str, string tail, string code, string path)
        {
            savebmp(code, path);
            Thread.Sleep(300);
            OpenPrinter();
            string[] strCollections = str.Split('@');
            StringBuilder strBuber = new StringBuilder();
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

                    val -= 1;

                    PrintText(outStrInfo, val);
                }
                else
                {
                    string outStrInfo = Common.getCorrectStr(strCollections[i].ToString()) + "\r\n";
                    PrintText(outStrInfo, 10);
                }
            }

            PrintBitmap_stdcall(path);

            PrintText("       \r\n", 10);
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

                        val -= 1;

                        // outStrInfo ends with \r\n, which Trim removes, so an entry with empty
                        // text prints nothing.
                        if (outStrInfo.Trim() != string.Empty)
                        {
                            PrintText(outStrInfo, val);
                        }
                    }
                    else
                    {
                        string outStrInfo = Common.getCorrectStr(strCollectionsTail[i].ToString()) + "\r\n";
                        if (outStrInfo.Trim() != string.Empty)
                        {
                            PrintText(outStrInfo, 10);
                        }
                    }
                }
            }

            //多留几行，不然不够
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);

            Thread.Sleep(300);
            CutPaper();
            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Renders message into an image file through ImagePrint and prints that file as a bitmap.
        /// It then pads with eight blank lines, waits, cuts and closes, and always returns true.
        /// </summary>
        public Boolean PrintImage(string message, string pageWidth, Boolean supMidOfPrint)
        {
            OpenPrinter();

            ImagePrint img = new ImagePrint();

            string path = img.getPrintImageForFENTAREL(pageWidth, message, supMidOfPrint, 7, 0.0, 30, FontStyle.Bold);

            PrintBitmap_stdcall(path);

            PrintText("       \r\n", 10);

            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);
            PrintText("       \r\n", 10);

            Thread.Sleep(300);
            CutPaper();

            ClosePrinterEx();

            return true;
        }

        /// <summary>
        /// Encodes code as a 200 by 200 QR code with ZXing and saves it as a BMP at path, replacing
        /// any file already there.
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

        //归零
        public void zeroReset()
        {
            // Sends the zero command; the native result is discarded.
            send_zero();
        }

        //去皮
        public Boolean digitalTare(string str)
        {
            // Passes str straight to the native tare call. The native result is ignored and true
            // is always returned.
            send_tare(str);

            return true;
        }

        //一键去皮
        public Boolean OneTouchTare()
        {
            // Sends an empty tare argument to the same native call that digitalTare uses, and
            // always returns true.
            send_tare("");

            return true;
        }

        public Boolean OpenCashDrawer()
        {
            // The native result is discarded, so a true return does not confirm that the drawer
            // opened.
            OpenCashDrawerEx();

            return true;
        }
    }

}
