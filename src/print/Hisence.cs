/*
 * Drives the receipt printer and cash drawer of a Hisence scale through its native point-of-sale
 * library (hisence\pos_ad_dll.dll), through one shared instance created on first use. Receipts are
 * lines "size^text" separated by '@'; PrintLineAndCode puts a QR code, written to a bitmap in the temp
 * folder, between the body and the footer.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Print;

namespace print
{
    /// <summary>
    /// 海信秤晶膜操作类
    /// </summary>
    public class Hisence
    {
        private static Hisence instance;

        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintText(string arg0, int arg1);
        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintBitmap(string arg0);
        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenCashDrawerEx();
        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenPrinter();
        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int ClosePrinterEx();
        [DllImport("hisence\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int CutPaper();

        public static Hisence Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new Hisence();
                }
                return instance;
            }
        }

        private Hisence() { }

        /// <summary>
        /// 普通打印
        /// </summary>
        public Boolean PrintLine(string input)
        {
            OpenPrinter();
            ScaleReceipt.PrintLines(input, false, PrintText);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        /// <summary>
        /// 打印小票并且打印二维码: body lines of str, the QR code of code, then the non-blank footer
        /// lines of tail.
        /// </summary>
        public Boolean PrintLineAndCode(string str, string tail, string code)
        {
            string path = Path.Combine(Path.GetTempPath(), "hisence_code.bmp");
            ScaleReceipt.SaveQRCode(code, path);

            OpenPrinter();
            ScaleReceipt.PrintLinesAndCode(str, tail, path, PrintText, PrintBitmap);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        //打开钱箱
        public Boolean OpenCashDrawer()
        {
            OpenCashDrawerEx();
            return true;
        }
    }
}
