/*
 * Shared by the scales with a built-in receipt printer that Aclas, Zonerich and Hisence drive, each through
 * its own native library: reading the weight into the Weight JSON (the buffer layout Digital and FreshWay
 * decode), sending the lines of a "size^text@size^text" receipt, and writing a QR code bitmap.
 */
using System;
using System.Threading;
using System.Drawing;
using System.Web.Script.Serialization;
using Print;

namespace print
{
    /// <summary>
    /// 电子秤小票公共方法
    /// </summary>
    internal static class ScaleReceipt
    {
        /// <summary>
        /// Reads the scale once into a 50-byte buffer through readStandard. Only the native result 0xF0 is
        /// decoded: status bits in byte 0 (1 stable, 2 zero point, 4 tare), weight text in bytes 1-7 and
        /// tare text in bytes 9-15, the tare text also going to currentTare. Any other code or exception
        /// gives the fallback JSON with underOverFlowFg 1 and weight 0, and leaves currentTare as it was.
        /// </summary>
        internal static string ReadWeight(Func<byte[], int> readStandard, ref string currentTare)
        {
            byte[] weigth = new byte[50];
            try
            {
                int result = readStandard(weigth);
                if (result == 0xF0)
                {
                    string szWeight = System.Text.Encoding.Default.GetString(weigth, 1, 7);
                    string szTare = System.Text.Encoding.Default.GetString(weigth, 9, 7);
                    Weight weight = new Weight();
                    weight.weight = Convert.ToDouble(szWeight);
                    weight.tare = Convert.ToDouble(szTare);
                    weight.underOverFlowFg = result;
                    weight.stabilizeFg = (weigth[0] & 1) == 1;
                    weight.zeroPointFg = (weigth[0] & 2) == 2;
                    weight.tareFg = (weigth[0] & 4) == 4;
                    currentTare = szTare;
                    return new JavaScriptSerializer().Serialize(weight);
                }
            }
            catch (Exception ex)
            {
                Logger.WriteLine("读取重量失败：" + ex.Message);
            }
            return "{\"underOverFlowFg\":1,\"stabilizeFg\":true,\"weight\":0.000,\"tare\":0,\"zeroPointFg\":false,\"tareFg\":false}";
        }

        /// <summary>
        /// Sends the lines of content (separated by '@') through printText. A "size^text" line has its size
        /// ('!' read as a space) raised to at least 10 and lowered by 1; a line without a prefix prints at
        /// 10. A size that is not an integer throws FormatException. With skipBlank, lines whose text is
        /// blank are not sent.
        /// </summary>
        internal static void PrintLines(string content, bool skipBlank, Func<string, int, int> printText)
        {
            string[] strCollections = content.Split('@');
            for (int i = 0; i < strCollections.Length; i++)
            {
                string[] strPubValue = strCollections[i].Split('^');
                string outStrInfo;
                int val = 10;
                if (strPubValue.Length > 1)
                {
                    outStrInfo = Common.getCorrectStr(strPubValue[1]) + "\r\n";
                    val = Convert.ToInt32(strPubValue[0].Replace('!', ' '));
                    if (val < 10)
                    {
                        val = 10;
                    }
                    val -= 1;
                }
                else
                {
                    outStrInfo = Common.getCorrectStr(strCollections[i]) + "\r\n";
                }
                if (!skipBlank || outStrInfo.Trim() != string.Empty)
                {
                    printText(outStrInfo, val);
                }
            }
        }

        /// <summary>
        /// Sends the body lines of str, the bitmap at path, one blank line and the non-blank footer lines of
        /// tail (a null tail throws).
        /// </summary>
        internal static void PrintLinesAndCode(string str, string tail, string path, Func<string, int, int> printText, Func<string, int> printBitmap)
        {
            PrintLines(str, false, printText);
            printBitmap(path);
            printText("       \r\n", 10);
            //页脚
            if (tail.Trim() != string.Empty)
            {
                PrintLines(tail, true, printText);
            }
        }

        /// <summary>
        /// 多留几行，切纸并关闭打印机: eight blank lines, a short pause, a cut and a close.
        /// </summary>
        internal static void Finish(Func<string, int, int> printText, Func<int> cutPaper, Func<int> closePrinter)
        {
            for (int i = 0; i < 8; i++)
            {
                printText("       \r\n", 10);
            }
            Thread.Sleep(300);
            cutPaper();
            closePrinter();
        }

        /// <summary>
        /// Writes code as a 200 by 200 QR code BMP at path, replacing any file there.
        /// </summary>
        internal static void SaveQRCode(string code, string path)
        {
            ZXing.BarcodeWriter bw = new ZXing.BarcodeWriter();
            bw.Format = ZXing.BarcodeFormat.QR_CODE;
            bw.Options = new ZXing.Common.EncodingOptions()
            {
                Height = 200,
                Width = 200
            };
            using (Bitmap temp = bw.Write(code))
            {
                temp.Save(path, System.Drawing.Imaging.ImageFormat.Bmp);
            }
        }
    }
}
