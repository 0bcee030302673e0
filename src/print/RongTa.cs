/*
 * Prints to a RongTa network receipt printer over a raw TCP socket with ESC/POS commands, through one
 * shared instance created on first use. The caller passes the printer's address (printerName) and TCP
 * port (portName, e.g. 9100). NetworkPrint renders the message to an image through ImagePrint and sends
 * it as a raster bitmap; NetworkPrintText sends the lines of a "size^text@size^text" message as GB2312
 * text. With isUnique set, a key already printed within 1440 minutes is not printed again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net.Sockets;
using System.Text;
using Print;

namespace print
{
    /// <summary>
    /// 融大网络打印机
    /// </summary>
    public class RongTa
    {
        private static RongTa instance;

        public static RongTa Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new RongTa();
                }
                return instance;
            }
        }

        private RongTa() { }

        /// <summary>
        /// 重复打印拦截: true when isUnique is set and key was already printed.
        /// </summary>
        private bool isRepeated(string key, bool isUnique)
        {
            Logger.WriteLine("开始进入重复打印拦截：" + key);
            Logger.WriteLine("是否重复打印拦截：" + isUnique.ToString());
            if (isUnique && CacheHelper.Get(key) != null)
            {
                Logger.WriteLine("拦截" + key + "已经重复");
                return true;
            }
            return false;
        }

        /// <summary>
        /// Sends data to printerName:portName and, with isUnique, remembers key for 1440 minutes.
        /// </summary>
        private void send(string portName, string printerName, byte[] data, string key, bool isUnique)
        {
            using (TcpClient client = new TcpClient())
            {
                client.SendTimeout = 5000;
                client.Connect(printerName, Convert.ToInt32(portName));
                NetworkStream stream = client.GetStream();
                stream.Write(data, 0, data.Length);
                stream.Flush();
            }
            if (isUnique)
            {
                CacheHelper.Set(key, key, 1440);
            }
        }

        /// <summary>
        /// 打印图片: renders message to a bitmap of pageWidth through ImagePrint and sends it as an
        /// ESC/POS raster image (GS v 0), then feeds and cuts. A connection failure throws.
        /// </summary>
        public void NetworkPrint(string portName, string pageWidth, string message, string printerName, string key, bool isUnique)
        {
            if (isRepeated(key, isUnique))
            {
                return;
            }

            ImagePrint img = new ImagePrint();
            string path = img.getPrintImageForFENTAREL(pageWidth, message, false, 7, 0.0, 30, FontStyle.Bold);

            List<byte> data = new List<byte>();
            data.AddRange(ESCPrinter.INIT);
            data.AddRange(ESCPrinter.Raster(path));
            // 走纸并切纸
            data.AddRange(ESCPrinter.FEED_CUT);

            send(portName, printerName, data.ToArray(), key, isUnique);
        }

        /// <summary>
        /// 打印文本: lines separated by '@'; a "size^text" line ('!' read as a space) is printed with
        /// character magnification size / 10 (at least 1, at most 8), other lines at normal size.
        /// Returns 1 when printed, 2 when the key was blocked as a repeat, 0 on any failure.
        /// </summary>
        public int NetworkPrintText(string portName, string pageWidth, string message, string printerName, string key, bool isUnique)
        {
            try
            {
                if (isRepeated(key, isUnique))
                {
                    return 2;
                }

                Encoding gb = Encoding.GetEncoding("GB2312");
                List<byte> data = new List<byte>();
                data.AddRange(ESCPrinter.INIT);
                foreach (string line in message.Split('@'))
                {
                    string[] strPubValue = line.Split('^');
                    string text = line;
                    int mag = 1;
                    if (strPubValue.Length > 1)
                    {
                        text = strPubValue[1];
                        mag = Math.Max(1, Math.Min(8, Convert.ToInt32(strPubValue[0].Replace('!', ' ')) / 10));
                    }
                    data.AddRange(new byte[] { 0x1D, 0x21, (byte)(((mag - 1) << 4) | (mag - 1)) });
                    data.AddRange(gb.GetBytes(Common.getCorrectStr(text) + "\n"));
                }
                // 恢复字号，走纸并切纸
                data.AddRange(new byte[] { 0x1D, 0x21, 0x00, 0x1B, 0x64, 0x04, 0x1D, 0x56, 0x42, 0x00 });

                send(portName, printerName, data.ToArray(), key, isUnique);
                return 1;
            }
            catch (Exception ex)
            {
                Logger.WriteLine("融大打印失败：" + ex.Message);
                return 0;
            }
        }
    }
}
