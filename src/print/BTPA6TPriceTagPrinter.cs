/*
 * Prints one price tag on a named BTP-A6T label printer through its system driver. The tag text
 * uses the layout of TSCPriceTagPrinter.PrintImage: rows separated by '@', each row a run of
 * {"fontSize":"n","top":t,"left":l[,"printtype":"barcode|qrbarcode"]}text elements, placed at
 * top * 100 and left * 100 + 30 printer dots (203 dpi) with a type height of fontSize * 3 dots; a
 * barcode element prints its text after '$' as EAN-13, a qrbarcode element as a QR code. The page
 * is pageWidth x pageHeight millimetres.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using Print;

namespace print
{
    /// <summary>
    /// 北洋BTP-A6T价签打印
    /// </summary>
    public class BTPA6TPriceTagPrinter
    {
        //1点 = 1/203英寸，以磅为单位绘制
        private const float PT_PER_DOT = 72f / 203;

        /// <summary>
        /// Print stores the tag text here because the page handler receives no content argument. A
        /// later Print call on the same instance overwrites it.
        /// </summary>
        private string message = "";

        /// <summary>
        /// 打印价签
        /// </summary>
        /// <param name="printerName">打印机名称</param>
        /// <param name="message">价签内容</param>
        /// <param name="pageWidth">纸张宽度(毫米)</param>
        /// <param name="pageHeight">纸张高度(毫米)</param>
        /// <returns></returns>
        public bool Print(string printerName, string message, string pageWidth, string pageHeight)
        {
            this.message = message;
            Logger.WriteLine("BTPA6T打印价签：" + printerName + " " + message);
            PriceTagPrinter.PrintPage(printerName, pageWidth, pageHeight, new PrintPageEventHandler(pd_PrintPage));
            // Print returns true no matter what the print job does.
            return true;
        }

        private void pd_PrintPage(object sender, PrintPageEventArgs e)
        {
            // Drawing is done in points, so every dot value is multiplied by PT_PER_DOT (72/203).
            // For example, a top of 100 dots becomes about 35.5 pt.
            e.Graphics.PageUnit = GraphicsUnit.Point;
            foreach (string body in message.Split('@'))
            {
                // A row with no '{' contains no element, so the row is skipped.
                if (!body.Contains("{"))
                {
                    continue;
                }
                // Splitting on '{' gives one piece per element. The piece before the first '{' is
                // empty or whitespace and is skipped below.
                foreach (string lineInfo in body.Split('{'))
                {
                    if (lineInfo.Trim().Length == 0)
                    {
                        continue;
                    }
                    string colBody = lineInfo.Trim();
                    // The printed text is everything after the first '}'. For example,
                    // `"fontSize":"12","top":1.5,"left":0.2}Price` yields Price.
                    string text = colBody.Substring(colBody.IndexOf("}") + 1);
                    int fontSize = 0, top = 0, left = 0;
                    string printType = "";
                    // Keys are found by substring match on each comma-separated part, and the
                    // parts are tested in this order.
                    foreach (string colInfo in lineInfo.Split(','))
                    {
                        if (colInfo.Contains("fontSize"))
                        {
                            // The start skips ':' and the opening quote, and the length drops the
                            // closing quote. For example, `"fontSize":"12"` gives start 12 and
                            // length 2, which reads 12.
                            fontSize = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 2, colInfo.Length - 1 - (colInfo.IndexOf(":") + 2))));
                        }
                        else if (colInfo.Contains("top"))
                        {
                            // The value is scaled from the layout unit to dots, so `"top":1.5`
                            // gives 150 dots.
                            top = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 1)) * 100);
                        }
                        else if (colInfo.Contains("left"))
                        {
                            // The extra 30 dots shift every element right, so `"left":0.2` gives
                            // 20 + 30 = 50 dots.
                            left = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 1)) * 100) + 30;
                        }
                        else if (colInfo.Contains("printtype"))
                        {
                            // The value is taken between the quotes that end at '}'. For example,
                            // `"printtype":"barcode"}...` gives start 13 and length 21 - 1 - 11 -
                            // 2 = 7, which reads barcode.
                            printType = colInfo.Substring(colInfo.IndexOf(":") + 2, colInfo.IndexOf("}") - 1 - colInfo.IndexOf(":") - 2);
                        }
                    }
                    // Only the part after the first '$' is encoded, so "A$123456789012" encodes
                    // 123456789012. Text with no '$' is encoded whole.
                    string code = text.Contains("$") ? text.Substring(text.IndexOf("$") + 1) : text;
                    // Equals compares exactly, so "qrbarcode" does not take this branch even
                    // though it contains "barcode".
                    if (printType.Equals("barcode"))
                    {
                        CreateEAN13Code ean = new CreateEAN13Code();
                        ean.Magnify = 2;
                        ean.Heigth = 80;
                        ean.FontSize = 16;
                        using (Bitmap bmp = ean.GetCodeImage(code))
                        {
                            // The barcode is placed 30 dots further right than left. Its drawn
                            // size of 226 x 80 dots equals the bitmap (113 modules × Magnify 2
                            // wide, Heigth 80 tall), so it is not stretched.
                            e.Graphics.DrawImage(bmp, (left + 30) * PT_PER_DOT, top * PT_PER_DOT, 226 * PT_PER_DOT, 80 * PT_PER_DOT);
                        }
                    }
                    else if (printType.Equals("qrbarcode"))
                    {
                        // The code uses version 4, 5 pixels per module, no quiet zone and is drawn
                        // at its own pixel size in dots. A version-4 code is 33 modules, so 165
                        // dots, about 20.7 mm.
                        using (Bitmap bmp = CreateQRCode.code(code, 4, 5, 0, 0, false))
                        {
                            e.Graphics.DrawImage(bmp, left * PT_PER_DOT, top * PT_PER_DOT, bmp.Width * PT_PER_DOT, bmp.Height * PT_PER_DOT);
                        }
                    }
                    else if (fontSize != 0)
                    {
                        // The type height is fontSize × 3 dots, so 12 gives 36 dots, about 12.8
                        // pt. An element with neither fontSize nor a code type is drawn nowhere.
                        using (Font font = new Font("Arial", fontSize * 3 * PT_PER_DOT, FontStyle.Regular, GraphicsUnit.Point))
                        {
                            e.Graphics.DrawString(text, font, Brushes.Black, left * PT_PER_DOT, top * PT_PER_DOT);
                        }
                    }
                }
            }
            // A tag is always a single page.
            e.HasMorePages = false;
        }
    }
}
