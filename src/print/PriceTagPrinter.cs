/*
 * Prints one price tag on the system default printer: the goods name on the first line and the
 * price in large bold type below it, on a page of the given width and height in millimetres.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using Print;

namespace print
{
    /// <summary>
    /// 价签打印
    /// </summary>
    public class PriceTagPrinter
    {
        private string name = "";
        private string price = "";

        /// <summary>
        /// 打印价签
        /// </summary>
        /// <param name="name">商品名称</param>
        /// <param name="price">价格</param>
        /// <param name="pageWidth">纸张宽度(毫米)</param>
        /// <param name="pageHeight">纸张高度(毫米)</param>
        /// <returns></returns>
        public bool Print(string name, string price, string pageWidth, string pageHeight)
        {
            this.name = name;
            this.price = price;
            Logger.WriteLine("打印价签：" + name + " " + price);
            PrintPage(null, pageWidth, pageHeight, new PrintPageEventHandler(pd_PrintPage));
            return true;
        }

        /// <summary>
        /// 在打印机上打印一页价签(打印机名称为null时用默认打印机)，纸张宽高为毫米，无边距
        /// </summary>
        internal static void PrintPage(string printerName, string pageWidth, string pageHeight, PrintPageEventHandler printPage)
        {
            PrintDocument pd = new PrintDocument();
            pd.DocumentName = "PriceTag";
            if (printerName != null)
            {
                pd.PrinterSettings.PrinterName = printerName;
            }
            //毫米换算为百分之一英寸
            int width = (int)(double.Parse(pageWidth) / 25.4 * 100);
            int height = (int)(double.Parse(pageHeight) / 25.4 * 100);
            pd.DefaultPageSettings.PaperSize = new PaperSize("PriceTag", width, height);
            pd.DefaultPageSettings.Margins = new Margins(0, 0, 0, 0);
            pd.PrintController = new StandardPrintController();
            pd.PrintPage += printPage;
            pd.Print();
        }

        private void pd_PrintPage(object sender, PrintPageEventArgs e)
        {
            //以磅为单位，1毫米 = 72/25.4磅
            e.Graphics.PageUnit = GraphicsUnit.Point;
            using (Font nameFont = new Font(ImagePrint.FONT, 11, FontStyle.Regular, GraphicsUnit.Point))
            using (Font priceFont = new Font(ImagePrint.FONT, 26, FontStyle.Bold, GraphicsUnit.Point))
            {
                e.Graphics.DrawString(Common.getCorrectStr(name), nameFont, Brushes.Black, 8, 10);
                e.Graphics.DrawString(Common.getCorrectStr(price), priceFont, Brushes.Black, 8, 36);
            }
            e.HasMorePages = false;
        }
    }
}
