/*
 * Sends raw ESC/POS commands to a receipt printer named as the system knows it, through one shared
 * instance created on first use. The bytes go to the printer's queue unchanged as a raw job
 * (lp -d <printer> -o raw). Print sends the lines of a "size^text@size^text" message as GB2312
 * text, a size of 20 or more printing at double width and height; OpenCashbox sends the drawer
 * kick pulse; PrintImage renders the message to a bitmap through ImagePrint and sends it as a
 * raster image. Text and images end with a feed and a cut.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Text;

namespace Print
{
    /// <summary>
    /// ESC/POS指令打印
    /// </summary>
    public class ESCPrinter
    {
        private static ESCPrinter instance;

        public static ESCPrinter Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new ESCPrinter();
                }
                return instance;
            }
        }

        private ESCPrinter() { }

        //初始化打印机
        internal static readonly byte[] INIT = { 0x1B, 0x40 };
        //走纸4行并切纸
        internal static readonly byte[] FEED_CUT = { 0x1B, 0x64, 0x04, 0x1D, 0x56, 0x42, 0x00 };
        //钱箱脉冲
        private static readonly byte[] OPEN_CASHBOX = { 0x1B, 0x70, 0x00, 0x19, 0xFA };

        /// <summary>
        /// 打印文本
        /// </summary>
        /// <param name="text">打印内容</param>
        /// <param name="printerName">打印机名称</param>
        /// <returns></returns>
        public bool Print(string text, string printerName)
        {
            Encoding gb = Encoding.GetEncoding("GB2312");
            List<byte> data = new List<byte>(INIT);
            foreach (string line in text.Split('@'))
            {
                string[] strPubValue = line.Split('^');
                string str = line;
                byte size = 0x00;
                if (strPubValue.Length > 1)
                {
                    str = strPubValue[1];
                    if (Convert.ToInt32(strPubValue[0].Replace('!', ' ')) >= 20)
                    {
                        //倍宽倍高
                        size = 0x11;
                    }
                }
                data.AddRange(new byte[] { 0x1D, 0x21, size });
                data.AddRange(gb.GetBytes(Common.getCorrectStr(str) + "\n"));
            }
            data.AddRange(new byte[] { 0x1D, 0x21, 0x00 });
            data.AddRange(FEED_CUT);
            return send(printerName, data.ToArray());
        }

        /// <summary>
        /// 打开钱箱
        /// </summary>
        /// <param name="printerName">打印机名称</param>
        /// <returns></returns>
        public bool OpenCashbox(string printerName)
        {
            List<byte> data = new List<byte>(INIT);
            data.AddRange(OPEN_CASHBOX);
            return send(printerName, data.ToArray());
        }

        /// <summary>
        /// 打印图片
        /// </summary>
        /// <param name="pageWidth">纸张宽度(厘米)</param>
        /// <param name="message">打印内容</param>
        /// <param name="printerName">打印机名称</param>
        /// <returns></returns>
        public bool PrintImage(string pageWidth, string message, string printerName)
        {
            ImagePrint img = new ImagePrint();
            string path = img.getPrintImageForTLD(pageWidth, message, false, 0, 0.0, 0, FontStyle.Regular);

            List<byte> data = new List<byte>(INIT);
            data.AddRange(Raster(path));
            data.AddRange(FEED_CUT);
            return send(printerName, data.ToArray());
        }

        /// <summary>
        /// GS v 0 光栅位图: the bitmap at path, pixels darker than mid grey printed black
        /// </summary>
        internal static List<byte> Raster(string path)
        {
            List<byte> data = new List<byte>();
            using (Bitmap bmp = new Bitmap(path))
            {
                int widthBytes = (bmp.Width + 7) / 8;
                data.AddRange(new byte[] { 0x1D, 0x76, 0x30, 0x00,
                    (byte)(widthBytes % 256), (byte)(widthBytes / 256),
                    (byte)(bmp.Height % 256), (byte)(bmp.Height / 256) });
                for (int y = 0; y < bmp.Height; y++)
                {
                    for (int xb = 0; xb < widthBytes; xb++)
                    {
                        byte b = 0;
                        for (int bit = 0; bit < 8; bit++)
                        {
                            int x = xb * 8 + bit;
                            if (x < bmp.Width)
                            {
                                Color c = bmp.GetPixel(x, y);
                                if ((c.R + c.G + c.B) / 3 < 128)
                                {
                                    b |= (byte)(0x80 >> bit);
                                }
                            }
                        }
                        data.Add(b);
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// 以原始数据方式发送到打印机队列
        /// </summary>
        private bool send(string printerName, byte[] data)
        {
            ProcessStartInfo info = new ProcessStartInfo("lp", "-s -d \"" + printerName + "\" -o raw");
            info.UseShellExecute = false;
            info.RedirectStandardInput = true;
            info.RedirectStandardError = true;
            using (Process p = Process.Start(info))
            {
                p.StandardInput.BaseStream.Write(data, 0, data.Length);
                p.StandardInput.Close();
                string error = p.StandardError.ReadToEnd();
                p.WaitForExit();
                if (p.ExitCode != 0)
                {
                    Logger.WriteLine("ESC打印失败：" + printerName + " " + error);
                    return false;
                }
            }
            return true;
        }
    }
}
