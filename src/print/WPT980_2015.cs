/*
 * Prints text on a Windows printer in two steps: ImagePrint renders the message into an image
 * file, and a PrintPage handler draws that file on the page. Afterwards, image files older than
 * three minutes are deleted from the working directory. The static IMAGE_NAME carries the file
 * path from PrintTextAndImage to the handler, so it must be set before Print is called, and every
 * instance shares it. CreateQRCode turns a string into an 80 by 80 QR bitmap, and Weight holds one
 * scale reading.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.IO;
using System.Web;
using PaymentAPI;
using ZXing;
using ZXing.QrCode;
using ZXing.Common;
using Print;

namespace print
{
    public class WPT980
    {
        //印刷するテスチュファウル名
        public static string IMAGE_NAME = "";
        // プリンターの名前
        // 可由环境变量WPT980_PRINTER指定
        public static string PRINTER_NAME = Environment.GetEnvironmentVariable("WPT980_PRINTER") ?? "WP-T800 Ver.2.95";

        // 印刷オブジェクトのインスタンス
        public object inputObject;

        public void PrintTextAndImage(string pageWidth, string message)
        {
            PrintDocument printDocument = new PrintDocument();

            //印刷するテスチュフアイル
            ImagePrint wPrint = new ImagePrint(PRINTER_NAME);
            IMAGE_NAME = wPrint.getPrintImageForWJPrinter(pageWidth, message, 0, -0.3, 30, System.Drawing.FontStyle.Regular);

            printDocument.PrintPage += new PrintPageEventHandler(printDocument_PrintA4Page);

            //設定するプリンターの名前
            printDocument.DefaultPageSettings.PrinterSettings.PrinterName = PRINTER_NAME;

            //PrintController Setting
            printDocument.PrintController = new StandardPrintController();


            // StandardPrintController prints without a status dialog. Print raises PrintPage
            // before it returns, and the handler reads the IMAGE_NAME set above.
            printDocument.Print();

            DirectoryInfo dir = new DirectoryInfo("./");

            // A file is deleted only if its name contains printImage and it was last written more
            // than three minutes ago. A file written four minutes earlier goes; one written two
            // minutes earlier stays.
            foreach (FileInfo file in dir.GetFiles())
            {
                // 古い印刷フアイル削除
                int result = DateTime.Compare(DateTime.Now, file.LastWriteTime.AddMinutes(3));
                if (result > 0)
                {
                    if (file.Name.Contains("printImage"))
                    {
                        file.Delete();
                    }
                }
            }
        }

        ///  <summary>
        ///  プリント開始イベント
        ///  </summary>
        ///  <param name="sender"></param>
        ///  <param name="e"></param>
        private void printDocument_PrintA4Page(object sender, PrintPageEventArgs e)
        {
            // Any failure while loading or drawing the image is caught and ignored, so the page
            // goes out with nothing drawn on it.
            try
            {
                // The using disposes the bitmap, which releases the image file so the cleanup loop
                // can delete it later.
                using (Bitmap scrImage = new Bitmap(IMAGE_NAME))
                {
                    e.Graphics.DrawImage(scrImage, new Point(0, 0));
                }
            }
            catch (Exception)
            {

            }
        }

        //QRコード生成
        public static Bitmap CreateQRCode(string asset)
        {
            // 产生QRCode
            var options = new QrCodeEncodingOptions()
            {
                DisableECI = true,
                CharacterSet = "UTF-8",
                Width = 80,
                Height = 80,
            };
            var writer = new BarcodeWriter();
            writer.Format = BarcodeFormat.QR_CODE;// 选择由ZXing代码中定义的条形码编码格式
            writer.Options = options;

            // UTF-8 is still used to encode the string; DisableECI only omits the character-set
            // marker from the symbol.
            return writer.Write(asset);
        }
    }

    /// <summary>
    /// Carries the values and status flags of one scale reading and has no behavior.
    /// underOverFlowFg is an int, while the other flags are booleans.
    /// </summary>
    public class Weight
    {
        public int underOverFlowFg;  //D_BIT_UOF  過負荷、未検出のあるとき 
        public Boolean stabilizeFg;  //D_BIT_STABLE  静止のあるとき 
        public double weight;
        public double tare;
        public Boolean zeroPointFg;  //D_BIT_ZPFOUND  重量0接点のあるとき 
        public Boolean tareFg;  //D_BIT_TFOUND  風袋引き算のあるとき 
    }
}
