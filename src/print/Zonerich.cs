/*
 * Drives a Zonerich scale with a built-in receipt printer and cash drawer through its native point-of-sale
 * library (zonerich\pos_ad_dll.dll, the same exports as Digital's), through one shared instance created
 * on first use. A weight read is decoded into the Weight JSON by ScaleReceipt; the last tare text read is
 * kept in currentTare for ClearTare. Printing opens the printer, sends the lines ("size^text" separated by
 * '@') or a bitmap, pads, cuts and closes.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Drawing;
using Print;

namespace print
{
    /// <summary>
    /// 震瑞称秤晶膜操作类
    /// </summary>
    public class Zonerich
    {
        private static Zonerich instance;
        /// <summary>
        /// Tare text from bytes 9-15 of the last decoded buffer, "0" before any read.
        /// </summary>
        private string currentTare = "0";

        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int read_standard(byte[] sbweight);
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintText(string arg0, int arg1);
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintBitmap(string arg0);
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_zero();
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_tare(string arg0);
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int clear_tare(string arg0);
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenCashDrawerEx();
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenPrinter();
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int ClosePrinterEx();
        [DllImport("zonerich\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int CutPaper();

        public static Zonerich Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new Zonerich();
                }
                return instance;
            }
        }

        private Zonerich() { }

        /// <summary>
        /// 读取电子秤的数据: the Weight JSON, or the fallback with underOverFlowFg 1 when the read fails.
        /// </summary>
        public string open()
        {
            return ScaleReceipt.ReadWeight(read_standard, ref currentTare);
        }

        /// <summary>
        /// 普通打印: input is the "size^text@..." string; any other type throws InvalidCastException.
        /// </summary>
        public Boolean PrintLine(object input)
        {
            string content = (string)input;
            OpenPrinter();
            ScaleReceipt.PrintLines(content, false, PrintText);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        /// <summary>
        /// Saves the QR code for code as a BMP at path, then prints the body lines of str, the QR
        /// bitmap, a blank line and the non-blank footer lines of tail.
        /// </summary>
        public Boolean PrintLineAndCode(string str, string tail, string code, string path)
        {
            ScaleReceipt.SaveQRCode(code, path);
            Thread.Sleep(300);
            OpenPrinter();
            ScaleReceipt.PrintLinesAndCode(str, tail, path, PrintText, PrintBitmap);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        /// <summary>
        /// Renders message into an image file through ImagePrint and prints it as a bitmap.
        /// </summary>
        public Boolean PrintImage(string message, string pageWidth)
        {
            OpenPrinter();
            ImagePrint img = new ImagePrint();
            string path = img.getPrintImageForFENTAREL(pageWidth, message, false, 7, 0.0, 30, FontStyle.Bold);
            PrintBitmap(path);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        //归零
        public void zeroReset()
        {
            send_zero();
        }

        //预置去皮
        public Boolean digitalTare(string str)
        {
            send_tare(str);
            return true;
        }

        //一键去皮
        public Boolean OneTouchTare()
        {
            send_tare("");
            return true;
        }

        //清除去皮: clears the tare last read into currentTare
        public Boolean ClearTare()
        {
            clear_tare(currentTare);
            return true;
        }

        public Boolean OpenCashDrawer()
        {
            OpenCashDrawerEx();
            return true;
        }
    }
}
