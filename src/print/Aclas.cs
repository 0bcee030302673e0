/*
 * Drives an Aclas scale with a built-in receipt printer and cash drawer through its native point-of-sale
 * library (aclas\pos_ad_dll.dll), through one shared instance created on first use. open reads the
 * weight and returns it as the Weight JSON (through ScaleReceipt); printHtml prints a receipt given as
 * lines "size^text" separated by '@'; zero, one-touch tare, preset tare and the drawer are single
 * native calls.
 */
using System;
using System.Runtime.InteropServices;
using Print;

namespace print
{
    /// <summary>
    /// 爱佳仕秤操作类
    /// </summary>
    public class Aclas
    {
        private static Aclas instance;

        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int read_standard(byte[] sbweight);
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int PrintText(string arg0, int arg1);
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_zero();
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_tare(string arg0);
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int send_pre_tare(string arg0);
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenCashDrawerEx();
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int OpenPrinter();
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int ClosePrinterEx();
        [DllImport("aclas\\pos_ad_dll.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int CutPaper();

        public static Aclas Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new Aclas();
                }
                return instance;
            }
        }

        private Aclas() { }

        /// <summary>
        /// 读取电子秤的数据: the Weight JSON, or the fallback with underOverFlowFg 1 when the read fails.
        /// </summary>
        public string open()
        {
            string tare = "0";
            return ScaleReceipt.ReadWeight(read_standard, ref tare);
        }

        /// <summary>
        /// 打印小票: input is the receipt string, lines separated by '@'. A "size^text" line has its
        /// size ('!' read as a space) raised to at least 10 and lowered by 1; other lines print at 10.
        /// Eight blank lines, a cut and a close follow. Any input that is not a string throws
        /// InvalidCastException.
        /// </summary>
        public Boolean printHtml(object input)
        {
            string content = (string)input;
            OpenPrinter();
            ScaleReceipt.PrintLines(content, false, PrintText);
            ScaleReceipt.Finish(PrintText, CutPaper, ClosePrinterEx);
            return true;
        }

        //归零
        public void zeroReset()
        {
            send_zero();
        }

        //去皮: an empty argument tares the load now on the scale
        public void tare()
        {
            send_tare("");
        }

        //预置去皮
        public void preTare(string str)
        {
            send_pre_tare(str);
        }

        //打开钱箱
        public void openCashDrawer()
        {
            OpenCashDrawerEx();
        }
    }
}
