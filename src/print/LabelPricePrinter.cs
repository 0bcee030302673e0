/*
 * Prints one 100 x 45 mm goods label on a named printer, laid out as TSCPriceTagPrinter.Print lays
 * out its TSC label: str holds up to eight '@'-separated rows whose '!'-separated parts are printed
 * side by side ('*' marks a large price and is not printed), code holds the EAN-13 barcode as the
 * first of its '@'-separated parts (printed when there are three parts or more), qrCode the QR
 * code text as the first of its '@'-separated parts.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using Print;

namespace print
{
    /// <summary>
    /// 标签价签打印
    /// </summary>
    public class LabelPricePrinter
    {
        private string str = "";
        private string code = "";
        private string qrCode = "";

        private const float PT_PER_DOT = 72f / 203;

        //各行的位置(点，203dpi)和字高
        private static readonly int[,] ROWS = { { 80, 0, 30 }, { 80, 60, 30 }, { 80, 110, 30 }, { 300, 100, 60 }, { 80, 150, 30 }, { 80, 190, 30 }, { 520, 240, 30 }, { 80, 240, 25 } };

        /// <summary>
        /// 打印标签
        /// </summary>
        /// <param name="printerName">打印机名称</param>
        /// <param name="str">打印内容</param>
        /// <param name="code">条码</param>
        /// <param name="qrCode">二维码</param>
        /// <returns></returns>
        public bool PrintLineAndCode(string printerName, string str, string code, string qrCode)
        {
            this.str = str;
            this.code = code;
            this.qrCode = qrCode;
            Logger.WriteLine("打印标签：" + printerName + " " + str);
            //100 x 45 毫米
            PriceTagPrinter.PrintPage(printerName, "100", "45", new PrintPageEventHandler(pd_PrintPage));
            return true;
        }

        private void pd_PrintPage(object sender, PrintPageEventArgs e)
        {
            //1点 = 1/203英寸，以磅为单位绘制
            e.Graphics.PageUnit = GraphicsUnit.Point;
            string[] spStr = str.Split('@');
            for (int i = 0; i < spStr.Length && i < ROWS.GetLength(0); i++)
            {
                string text = string.Join(" ", spStr[i].Replace("*", "").Split(new char[] { '!' }, StringSplitOptions.RemoveEmptyEntries));
                if (text.Trim().Length > 0)
                {
                    using (Font font = new Font(ImagePrint.FONT, ROWS[i, 2] * PT_PER_DOT, FontStyle.Regular, GraphicsUnit.Point))
                    {
                        e.Graphics.DrawString(text, font, Brushes.Black, ROWS[i, 0] * PT_PER_DOT, ROWS[i, 1] * PT_PER_DOT);
                    }
                }
            }
            string[] barCode = code.Split('@');
            if (barCode.Length > 2)
            {
                CreateEAN13Code ean = new CreateEAN13Code();
                ean.Magnify = 2;
                ean.Heigth = 80;
                ean.FontSize = 16;
                using (Bitmap bmp = ean.GetCodeImage(barCode[0]))
                {
                    e.Graphics.DrawImage(bmp, 300 * PT_PER_DOT, 170 * PT_PER_DOT, 226 * PT_PER_DOT, 80 * PT_PER_DOT);
                }
            }
            string qr = qrCode.Split('@')[0];
            if (qr.Length > 0)
            {
                using (Bitmap bmp = CreateQRCode.code(qr, 4, 4, 0, 0, false))
                {
                    e.Graphics.DrawImage(bmp, 570 * PT_PER_DOT, 50 * PT_PER_DOT, 160 * PT_PER_DOT, 160 * PT_PER_DOT);
                }
            }
            e.HasMorePages = false;
        }
    }
}
