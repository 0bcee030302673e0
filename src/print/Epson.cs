/*
 * Prints receipts to one configured Windows printer, either through ESCPrinter or by drawing pages
 * with System.Drawing and waiting on the StatusAPI monitor until the receipt is reported finished.
 * Each public print method first reads the printer's WMI status through getStatus and refuses to
 * print when it is 2. Most of them can skip a job whose key is already in CacheHelper, and they
 * record the key only after a print counts as done, so a failed job can be sent again. The
 * caller's text is stored in instance fields before Print is called, and the PrintPage handlers
 * read those fields back to lay out the page.
 */
using System;
using System.Linq;
using System.Text;
using System.Web;
using System.Drawing.Printing;
using System.Drawing;
using System.Drawing.Imaging;
using System.Management;
using System.Threading;

namespace Print
{
    /*
        用于 小票打印
    */
    public class Epson
    {
        //小票打印机名称
        //可由环境变量EPSON_PRINTER指定
        private static readonly string PRINTER_NAME = Environment.GetEnvironmentVariable("EPSON_PRINTER") ?? "EPSON TM-T88V Receipt";

        /// <summary>
        /// Status monitor shared by all print methods. It is created only inside the Instance
        /// getter, so any method that calls OpenMonPrinter or reads Status needs Instance to have
        /// been read at least once.
        /// </summary>
        private static com.epson.pos.driver.StatusAPI m_objAPI;

        public static Epson instance;
        /// <summary>
        /// Lazily creates the single instance on first read and the status monitor with it. There
        /// is no locking, so two threads reading it at the same moment can each run the creation
        /// branch.
        /// </summary>
        public static Epson Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new Epson();
                    m_objAPI = new com.epson.pos.driver.StatusAPI();
                }
                return instance;
            }
        }
        private Epson()
        {
        }

        /// <summary>
        /// Receipt text for pdPrint_PrintPage. PrintLine and PrintLineOld set it from the first
        /// argument before printing, and the handler casts it back to string.
        /// </summary>
        public object inputObject;
        /// <summary>
        /// Header section for pdPrint_PrintPage1 and pdPrint_PrintPageAPP, split on '@'. It is set
        /// just before Print, so calls that overlap on the shared instance overwrite each other's
        /// text.
        /// </summary>
        private string inputstr;
        /// <summary>
        /// Footer section, drawn below the image with the same '^' size rules as the header.
        /// </summary>
        private string inputtail;
        /// <summary>
        /// Holds the image file path, not a code value. The page handlers load it with
        /// Image.FromFile.
        /// </summary>
        private string inputcode;

        /// <summary>
        /// Expects an object[] of text, dedupe code and a string that Convert.ToBoolean can read.
        /// It returns true both after a successful print and when a duplicate is skipped, and false
        /// on printer status 2, on a failed ESCPrinter.Print, or on any exception.
        /// </summary>
        public bool PrintLine(object input)
        {
            try
            {
                // A non-array argument, or one with fewer than three items, throws here and the
                // outer catch returns false.
                object[] parms = (object[])input;
                string code = "";
                bool isUnique = false;
                for (int i = 0; i < parms.Length; i++)
                {
                    inputObject = parms[0].ToString();
                    code = parms[1].ToString();
                    isUnique = Convert.ToBoolean(parms[2].ToString());
                }
                PrintDocument pdPrint = new PrintDocument();
                pdPrint.PrintPage += new PrintPageEventHandler(pdPrint_PrintPage);
                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME;
                try
                {
                    // Reads the printer's WMI status. A printer that cannot be found makes
                    // getStatus throw, which the inner catch turns into false.
                    int pstatus = getStatus(PRINTER_NAME);
                    string strMsg = string.Empty;
                    switch (pstatus)
                    {
                        // Only status 2 stops the job, the value GetPrinterStatus labels as an
                        // error. Busy, offline and every other value go on to print.
                        case 2:
                            strMsg = "错误(Printer Error）";
                            Logger.WriteLine("打印机状态异常");
                            return false;
                        default:
                            break;
                    }


                    Logger.WriteLine("开始进入重复打印拦截：" + code);
                    Logger.WriteLine("是否重复打印拦截：" + isUnique.ToString());
                    // Dedupe applies only when the caller asks for it. Without it the same code
                    // can print any number of times.
                    if (isUnique)
                    {

                        if (CacheHelper.Get(code) == null)
                        {
                            Logger.WriteLine(code + "没有打印过，开始进入打印");
                        }

                        else
                        {
                            Logger.WriteLine("拦截" + code + "已经重复");
                            // A skipped duplicate reports success, so the caller handles it like a
                            // finished print.
                            return true;
                        }
                    }

                    string strLine = (string)inputObject;
                    // The actual output goes through ESCPrinter with the raw text and printer
                    // name. Its false result stops the method before the code is cached.
                    if (!ESCPrinter.Instance.Print(strLine,PRINTER_NAME))
                    {
                        return false;
                    }
                    //打印成功后才记下，失败的可以重打
                    if (isUnique)
                    {
                        // Records the code with an expiry argument of 1440 only after a successful
                        // print. A later call with the same code and isUnique true is then skipped
                        // until CacheHelper drops the entry.
                        CacheHelper.Set(code, code, 1440);
                    }
                }
                catch { return false; }
            }
            catch (Exception) { return false; }
            Logger.WriteLine("PrintLine6:" + System.DateTime.Now.ToLongTimeString());
            return true;
        }
        /// <summary>
        /// Prints the same object[] input as PrintLine but draws it with pdPrint_PrintPage and
        /// waits on the status monitor. It returns true only if the receipt-end flag was seen, or
        /// when a duplicate is skipped.
        /// </summary>
        public bool PrintLineOld(object input)
        {
            bool printEnd = false;
            try
            {
                object[] parms = (object[])input;
                string code = "";
                bool isUnique = false;
                for (int i = 0; i < parms.Length; i++)
                {
                    inputObject = parms[0].ToString();
                    code = parms[1].ToString();
                    isUnique = Convert.ToBoolean(parms[2].ToString());
                }
                PrintDocument pdPrint = new PrintDocument();
                pdPrint.PrintPage += new PrintPageEventHandler(pdPrint_PrintPage);
                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME;
                try
                {
                    int pstatus = getStatus(PRINTER_NAME);
                    string strMsg = string.Empty;
                    switch (pstatus)
                    {
                        case 2:
                            strMsg = "错误(Printer Error）";
                            Logger.WriteLine("打印机状态异常");
                            return false;
                        default:
                            break;
                    }

                    Logger.WriteLine("开始进入重复打印拦截：" + code);
                    Logger.WriteLine("是否重复打印拦截：" + isUnique.ToString());
                    if (isUnique)
                    {
                        
                        if (CacheHelper.Get(code) == null)
                        {
                            Logger.WriteLine(code + "没有打印过，开始进入打印");
                        }

                        else
                        {
                            Logger.WriteLine("拦截" + code + "已经重复");
                            return true;
                        }
                    }

                    // Opens the status monitor for the local printer by name. If that fails,
                    // nothing prints, printEnd stays false and the method returns false.
                    if (m_objAPI.OpenMonPrinter(
                            com.epson.pos.driver.OpenType.fptr_pt_local_printer,
                            pdPrint.PrinterSettings.PrinterName) == com.epson.pos.driver.ErrorCode.fptr_e_ok)
                    {

                        // If the printer name does not resolve to a valid printer, printing is
                        // skipped and the method returns false.
                        if (pdPrint.PrinterSettings.IsValid)
                        {
                            pdPrint.DocumentName = "Testing";
                            // PrintDocument.Print raises PrintPage on this thread, so inputObject
                            // must already hold the text when this line runs.
                            pdPrint.Print();

                            // Polls the monitor with no delay between checks. It stops when the
                            // status text contains the receipt-end flag's name, which sets
                            // printEnd, or the offline flag's name, which leaves printEnd false.
                            // Any other state keeps the loop spinning.
                            do
                            {
                                if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_receipt_printend.ToString()))
                                    printEnd = true;
                                else if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_off_line.ToString()))
                                    break;
                            } while (printEnd == false);
                        }
                        else
                        {

                        }


                        // The monitor is closed once the wait ends or is skipped, before the cache
                        // is updated.
                        if (m_objAPI.CloseMonPrinter() != com.epson.pos.driver.ErrorCode.fptr_e_ok)
                        {
                        }
                    }
                    else
                    {

                    }
                    //打印完成后才记下，失败的可以重打
                    if (printEnd && isUnique)
                    {
                        // Caching requires both a confirmed print end and isUnique, so an offline
                        // or unconfirmed job stays printable again.
                        CacheHelper.Set(code, code, 1440);
                    }
                }
                catch { return false; }
            }
            catch (Exception) { return false; }
            Logger.WriteLine("PrintLine6:" + System.DateTime.Now.ToLongTimeString());
            return printEnd;
        }

        /// <summary>
        /// Lays out inputObject as '@'-separated lines whose pieces start with '{', hold
        /// comma-separated key:value settings, and end with '}' followed by the text to draw. Any
        /// exception while drawing is swallowed and the page ends with what was drawn so far.
        /// </summary>
        private void pdPrint_PrintPage(object sender, PrintPageEventArgs e)
        {
            try
            {
                Font printFont = new Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point);

                // All positions below are in points, so left and top values are point offsets on
                // the page.
                e.Graphics.PageUnit = GraphicsUnit.Point;
                float fromLeft = 79;
                float fromTop = 0;
                float lineHeight = printFont.GetHeight(e.Graphics) - 1.5f;
                fromLeft = 10;
                fromTop = 24 + lineHeight;

                string input = (string)inputObject;
                // Each '@' segment is handled on its own. Positions come only from each piece's
                // own top and left, not from a running cursor.
                string[] allLines =input.Split('@');

                StringBuilder lastLine = new StringBuilder();
                foreach (var line in allLines)
                {
                    int fontSize = 10;
                    int top = 0;
                    int left = 0;
                    var model = line.Trim();
                    string printType = "";
                    string column = "";
                    int lineSize = 10;


                    // Segments without '{' draw nothing.
                    if (line.Contains("{")==true && line.Length>0)
                    {
                        foreach (var element in line.Split('{'))
                        {
                            // Splitting a segment that starts with '{' gives an empty first piece,
                            // which is skipped here.
                            if (element!="" && element.Length > 0) //时有可能出现为空的情况。
                            {
                                var str = element.Trim();
                                // The text to draw is everything after the first '}'. A piece with
                                // no '}' gives IndexOf -1, so the whole trimmed piece becomes the
                                // text.
                                var txt1 = str.Substring(str.IndexOf("}") + 1);
                                foreach (var el in element.Split(','))
                                {
                                    if (el.Contains("fontSize"))
                                    {
                                        // Skips the colon and one more character and drops the
                                        // last character. For fontSize:"12" the colon is at 8, so
                                        // it takes 2 characters from index 10, giving "12". A
                                        // fractional size is rounded by Convert.ToInt32.
                                        var f1 = el.Substring(el.IndexOf(":") + 2, el.Length - 1 - (el.IndexOf(":") + 2));
                                        fontSize = Convert.ToInt32(double.Parse(f1));
                                    }
                                    else if (el.Contains("top"))
                                    {
                                        var f2 = el.Substring(el.IndexOf(":") + 1);
                                        // The top value is scaled by 20 and shifted by how much
                                        // the previous drawn piece's size exceeded 10. For
                                        // example, top:3 after a 12-point piece gives 60 + 2 = 62.
                                        top = Convert.ToInt32(double.Parse(f2) * 20) + (lineSize - 10);//上一次的字体大小
                                    }
                                    else if (el.Contains("left"))
                                    {
                                        var f3 = el.Substring(el.IndexOf(":") + 1);
                                        // The left value is scaled by 15, so left:2 places the
                                        // text at 30 points.
                                        left = Convert.ToInt32(double.Parse(f3) * 15);
                                    }
                                    else if (el.Contains("printtype"))
                                    {
                                        // Takes the text between the character after the colon and
                                        // the character before '}', so the '}' must be in this
                                        // same comma part. For printtype:"text"} this yields
                                        // "text".
                                        printType = el.Substring(el.IndexOf(":") + 2, el.IndexOf("}") - 1- el.IndexOf(":") - 2);
                                    }
                                    else if (el.Contains("column") && el.Contains("fQuantity"))
                                    {
                                        column = "fQuantity";
                                    }
                                }
                                // Pieces without a fontSize key keep the default of 10 and are
                                // drawn. Only an explicit size of 0 suppresses drawing.
                                if (fontSize != 0)
                                {
                                    string correctStr = Common.getCorrectStr(txt1);
                                    Font penttt = new Font("Microsoft Sans Serif", fontSize, FontStyle.Regular, GraphicsUnit.Point);
                                    e.Graphics.DrawString(correctStr, penttt, Brushes.Black, left, top);
                                    // Remembers this size so the next piece's top offset can
                                    // adjust for it.
                                    lineSize = fontSize;
                                }
                            }
                        }
                    }
                }
                e.HasMorePages = false;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Prints a header, the image at path, and a footer through pdPrint_PrintPage1, with the
        /// same status check, key-based dedupe and print-end wait as PrintLineOld. The image file
        /// must already exist, since this method does not create it.
        /// </summary>
        public bool PrintLineAndCode(string str, string tail, string code, string path, string key, bool isUnique)
        {
            bool printEnd = false;
            try
            {

                // These fields must be set before Print, because the page handler reads them
                // during that call.
                inputstr = str;
                inputtail = tail;
                inputcode = path;
                PrintDocument pdPrint = new PrintDocument();
                pdPrint.PrintPage += new PrintPageEventHandler(pdPrint_PrintPage1);
                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME;
                try
                {
                    int pstatus = getStatus(PRINTER_NAME);
                    string strMsg = string.Empty;
                    switch (pstatus)
                    {
                        case 2:
                            strMsg = "错误(Printer Error）";
                            Logger.WriteLine("打印机状态异常");
                            return false;
                        default:
                            break;
                    }

                    Logger.WriteLine("开始进入重复打印拦截：" + key);
                    Logger.WriteLine("是否重复打印拦截：" + isUnique.ToString());
                    if (isUnique)
                    {

                        // Dedupe here uses key rather than code. A match returns true without
                        // opening the monitor.
                        if (CacheHelper.Get(key) == null)
                        {
                            Logger.WriteLine(key + "没有打印过，开始进入打印");
                        }

                        else
                        {
                            Logger.WriteLine("拦截"+key + "已经重复");
                            return true;
                        }
                    }

                    if (m_objAPI.OpenMonPrinter(
                            com.epson.pos.driver.OpenType.fptr_pt_local_printer,
                            pdPrint.PrinterSettings.PrinterName) == com.epson.pos.driver.ErrorCode.fptr_e_ok)
                    {

                        if (pdPrint.PrinterSettings.IsValid)
                        {
                            pdPrint.DocumentName = "Testing";
                            pdPrint.Print();

                            // Same wait as PrintLineOld: it ends on receipt-end, which sets
                            // printEnd, or on offline, which leaves it false.
                            do
                            {
                                if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_receipt_printend.ToString()))

                                    printEnd = true;
                                else if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_off_line.ToString()))
                                    break;
                            } while (printEnd == false);
                        }
                        else
                        {

                        }


                        if (m_objAPI.CloseMonPrinter() != com.epson.pos.driver.ErrorCode.fptr_e_ok)
                        {
                        }
                    }
                    else
                    {

                    }
                    //打印完成后才记下，失败的可以重打
                    if (printEnd && isUnique)
                    {
                        // The key is cached only after a confirmed print end.
                        CacheHelper.Set(key, key, 1440);
                    }
                }
                catch { return false; }
            }
            catch (Exception) { return false; }
            Logger.WriteLine("PrintLine6:" + System.DateTime.Now.ToLongTimeString());
            return printEnd;
        }
        /// <summary>
        /// Draws the header lines, then the image, then the footer lines, moving one vertical
        /// cursor down the page. A bad size prefix or a missing image throws, which is swallowed
        /// and leaves a partly drawn page.
        /// </summary>
        private void pdPrint_PrintPage1(object sender, PrintPageEventArgs e)
        {
            try
            {
                Font printFont = new Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point);

                e.Graphics.PageUnit = GraphicsUnit.Point;
                float fromLeft = 79;
                float fromTop = 0;
                float lineHeight = printFont.GetHeight(e.Graphics) - 1.5f;
                fromLeft = 10;
                fromTop = 24 + lineHeight;

                // The cursor starts 24 points plus one line height from the top. The line height
                // is the height of 10-point text minus 1.5.
                string[] all = inputstr.Split('@');
                StringBuilder lastLine = new StringBuilder();
                //读取商品名称列表。
                for (int i = 0; i < all.Length; i++)
                {
                    // A line of the form size^text gets its own font size. A line without '^' is
                    // drawn whole at 8 points.
                    string[] line = all[i].ToString().Split('^');
                    if (line.Length > 1)
                    {
                        string str = Common.getCorrectStr(line[1].ToString()) + "\r\n";
                        string s1 = line[0].ToString();
                        s1 = s1.Replace('!', ' ');
                        // '!' in the size part becomes a space, which Convert.ToInt32 accepts
                        // around digits. Header sizes are reduced by 2, so "!14" draws at 12
                        // points.
                        int pl = Convert.ToInt32(s1)-2;
                        
                        Font p1l = new Font("Microsoft Sans Serif", pl, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                        // Larger fonts push the next line down by their excess over 10. A 12-point
                        // line adds 2 plus lineHeight, while sizes under 10 pull the cursor back
                        // up.
                        fromTop += pl - 10;
                    }
                    else
                    {
                        // A segment with no '^', including an empty one, still advances the cursor
                        // by one line height.
                        string str = Common.getCorrectStr(all[i].ToString()) + "\r\n";
                        Font p1l = new Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                    }
                    fromTop += lineHeight;
                }

                //中间插入图表。
                using (Image img = Image.FromFile(inputcode))
                {
                    // The image is scaled to 100×100 points at x = 60, whatever size the file is.
                    e.Graphics.DrawImage(img, 60, fromTop, 100, 100);
                }
                // A 105-point step leaves a 5-point gap below the image before the footer.
                fromTop += 105;


                // Footer lines follow the header rules but use the size as given, without
                // subtracting 2.
                all = inputtail.Split('@');
                for (int i = 0; i < all.Length; i++)
                {
                    string[] line = all[i].ToString().Split('^');
                    if (line.Length > 1)
                    {
                        string str = Common.getCorrectStr(line[1].ToString()) + "\r\n";
                        string s1 = line[0].ToString();
                        s1 = s1.Replace('!', ' ');
                        int pl = Convert.ToInt32(s1);
                        Font p1l = new Font("Microsoft Sans Serif", pl, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                        fromTop += pl - 10;
                    }
                    else
                    {
                        string str = Common.getCorrectStr(all[i].ToString()) + "\r\n";
                        Font p1l = new Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                    }
                    fromTop += lineHeight;
                }

                e.HasMorePages = false;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Encodes code as a 200×200 pixel QR image and writes it to path as BMP, overwriting any
        /// file already there.
        /// </summary>
        public void savebmp(string code, string path)
        {
            ZXing.BarcodeWriter barcodeWriter = new ZXing.BarcodeWriter();

            barcodeWriter.Format = ZXing.BarcodeFormat.QR_CODE;
            barcodeWriter.Options = new ZXing.Common.EncodingOptions
            {
                Width = 200,
                Height = 200
            };
            System.Drawing.Bitmap b = barcodeWriter.Write(code);
            
            b.Save(path, ImageFormat.Bmp);

        }

        /// <summary>
        /// Generates the QR image and then prints like PrintLineAndCode, but with no duplicate
        /// check and no caching. It returns true only when the receipt-end flag is seen.
        /// </summary>
        public bool PrintLineAndCodeAPP(string str, string tail, string code, string path)
        {
            bool printEnd = false;
            try
            {
                //生成二维码
                savebmp(code, path);
                // Waits half a second after writing the bitmap before the page handler reads it
                // from the same path.
                Thread.Sleep(500);

                #region 打印
                inputstr = str;
                inputtail = tail;
                inputcode = path;
                PrintDocument pdPrint = new PrintDocument();
                pdPrint.PrintPage += new PrintPageEventHandler(pdPrint_PrintPageAPP);
                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME;
                try
                {
                    int pstatus = getStatus(PRINTER_NAME);
                    string strMsg = string.Empty;
                    switch (pstatus)
                    {
                        case 2:
                            strMsg = "错误(Printer Error）";
                            Logger.WriteLine("打印机状态异常");
                            return false;
                        default:
                            break;
                    }




                    // A failure to open the monitor leaves printEnd false, so the method returns
                    // false without printing.
                    if (m_objAPI.OpenMonPrinter(
                            com.epson.pos.driver.OpenType.fptr_pt_local_printer,
                            pdPrint.PrinterSettings.PrinterName) == com.epson.pos.driver.ErrorCode.fptr_e_ok)
                    {

                        if (pdPrint.PrinterSettings.IsValid)
                        {
                            pdPrint.DocumentName = "Testing";
                            pdPrint.Print();

                            do
                            {
                                if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_receipt_printend.ToString()))

                                    printEnd = true;
                                else if (m_objAPI.Status.ToString().Contains(com.epson.pos.driver.ASB.fptr_asb_off_line.ToString()))
                                    break;
                            } while (printEnd == false);
                        }
                        else
                        {

                        }


                        if (m_objAPI.CloseMonPrinter() != com.epson.pos.driver.ErrorCode.fptr_e_ok)
                        {
                        }
                    }
                    else
                    {

                    }
                }
                catch { return false; }
                #endregion
            }
            catch (Exception) { return false; }
         
            return printEnd;
        }
        /// <summary>
        /// Same layout as pdPrint_PrintPage1: header sizes minus 2, a 100×100-point image at x = 60
        /// with a 105-point step, then the footer at its given sizes.
        /// </summary>
        private void pdPrint_PrintPageAPP(object sender, PrintPageEventArgs e)
        {
            try
            {
                Font printFont = new Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point);

                e.Graphics.PageUnit = GraphicsUnit.Point;
                float fromLeft = 79;
                float fromTop = 0;
                float lineHeight = printFont.GetHeight(e.Graphics) - 1.5f;
                fromLeft = 10;
                fromTop = 24 + lineHeight;

                string[] all = inputstr.Split('@');
                StringBuilder lastLine = new StringBuilder();
                //读取商品名称列表。
                for (int i = 0; i < all.Length; i++)
                {
                    string[] line = all[i].ToString().Split('^');
                    if (line.Length > 1)
                    {
                        string str = Common.getCorrectStr(line[1].ToString()) + "\r\n";
                        string s1 = line[0].ToString();
                        s1 = s1.Replace('!', ' ');
                        // For example, "!16" becomes " 16", then 16 - 2 = 14 points.
                        int pl = Convert.ToInt32(s1)-2;
                        Font p1l = new Font("Microsoft Sans Serif", pl, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                        fromTop += pl - 10;
                    }
                    else
                    {
                        string str = Common.getCorrectStr(all[i].ToString()) + "\r\n";
                        Font p1l = new Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                    }
                    fromTop += lineHeight;
                }

                //中间插入图表。
                using (Image img = Image.FromFile(inputcode))
                {
                    e.Graphics.DrawImage(img, 60, fromTop, 100, 100);
                }
                fromTop += 105;


                all = inputtail.Split('@');
                for (int i = 0; i < all.Length; i++)
                {
                    string[] line = all[i].ToString().Split('^');
                    if (line.Length > 1)
                    {
                        string str = Common.getCorrectStr(line[1].ToString()) + "\r\n";
                        string s1 = line[0].ToString();
                        s1 = s1.Replace('!', ' ');
                        int pl = Convert.ToInt32(s1);
                        Font p1l = new Font("Microsoft Sans Serif", pl, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                        fromTop += pl - 10;
                    }
                    else
                    {
                        string str = Common.getCorrectStr(all[i].ToString()) + "\r\n";
                        Font p1l = new Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point);
                        e.Graphics.DrawString(str, p1l, Brushes.Black, fromLeft, fromTop);
                    }
                    fromTop += lineHeight;
                }

                e.HasMorePages = false;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Draws a fixed example receipt of text lines at 10 points with a tighter line step.
        /// </summary>
        private void pdPrint_PrintPageSample(object sender, PrintPageEventArgs e)
        {
            Font printFont = new Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point);

            e.Graphics.PageUnit = GraphicsUnit.Point;
            float fromLeft = 79;
            float fromTop = 0;
            // This step is 2 points tighter than in the other handlers, which subtract 1.5 instead
            // of 3.5.
            float lineHeight = printFont.GetHeight(e.Graphics) - 3.5f;
            fromLeft = 10;
            fromTop = 24 + lineHeight;
            //here is the example, build the receipt print out by yourself.
            e.Graphics.DrawString(
              "123xxstreet,xxxcity,xxxxstate"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "              TEL   9999-99-9999       C#2"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "       November.23, 2007     PM 4:24"
            , printFont, Brushes.Black, fromLeft, fromTop);
            // An extra gap of 2.5 line heights separates the header lines from the item lines.
            fromTop += lineHeight * 2.5f;
            e.Graphics.DrawString(
              "apples                       $20.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "grapes                       $30.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "bananas                      $40.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "lemons                       $50.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "oranges                      $60.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            // A gap of 2.3 line heights separates the items from the totals.
            fromTop += lineHeight * 2.3f;
            e.Graphics.DrawString(
              "Tax excluded.               $200.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "Tax     5.0%                 $10.00"
            , printFont, Brushes.Black, fromLeft, fromTop);
            fromTop += lineHeight;
            e.Graphics.DrawString(
              "___________________________________"
            , printFont, Brushes.Black, fromLeft, fromTop);

            e.HasMorePages = false;

        }
        /// <summary>
        /// 返回打印机状态
        /// </summary>
        /// <param name="PrinterName"></param>
        /// <returns></returns>
        public string GetPrinterStatus(string PrinterName)
        {
            // Calls getStatus, so a printer that WMI cannot find makes this method throw instead
            // of returning a label.
            int pstatus = getStatus(PrinterName);
            string strMsg = string.Empty;
            switch (pstatus)
            {
                case 0:
                    strMsg = "准备就绪（Ready）";
                    break;
                case 512:
                    strMsg = "忙(Busy）";
                    break;
                case 4194304:
                    strMsg = "被打开（Printer Door Open）";
                    break;
                case 2:
                    strMsg = "错误(Printer Error）";
                    break;
                case 32768:
                    strMsg = "初始化(Initializing）";
                    break;
                case 256:
                    strMsg = "正在输入,输出（I/O Active）";
                    break;
                case 32:
                    strMsg = "手工送纸（Manual Feed）";
                    break;
                case 262144:
                    strMsg = "无墨粉（No Toner）";
                    break;
                case 4096:
                    strMsg = "不可用（Not Available）";
                    break;
                case 128:
                    strMsg = "脱机（Off Line）";
                    break;
                case 2097152:
                    strMsg = "内存溢出（Out of Memory）";
                    break;
                case 2048:
                    strMsg = "输出口已满（Output Bin Full）";
                    break;
                case 524288:
                    strMsg = "当前页无法打印（Page Punt）";
                    break;
                case 8:
                    strMsg = "塞纸（Paper Jam）";
                    break;
                case 16:
                    strMsg = "打印纸用完（Paper Out）";
                    break;
                case 64:
                    strMsg = "纸张问题（Page Problem）";
                    break;
                case 1:
                    strMsg = "暂停（Paused）";
                    break;
                case 4:
                    strMsg = "正在删除（Pending Deletion）";
                    break;
                case 1024:
                    strMsg = "正在打印（Printing）";
                    break;
                case 16384:
                    strMsg = "正在处理（Processing）";
                    break;
                case 131072:
                    strMsg = "墨粉不足（Toner Low）";
                    break;
                case 1048576:
                    strMsg = "需要用户干预（User Intervention）";
                    break;
                case 536870912:
                    strMsg = "等待（Waiting）";
                    break;
                case 65536:
                    strMsg = "热机中（Warming Up）";
                    break;
                // Any value not listed above, including combined values, gets the unknown label.
                default:
                    strMsg = "未知状态（Unknown Status）";
                    break;
            }
            return strMsg;
        }

        /// <summary>
        /// Looks the printer up by name as a Win32_Printer WMI object and returns its PrinterStatus
        /// property as an int.
        /// </summary>
        public int getStatus(string PrinterName)
        {
            // The name is put inside single quotes as given, so a name containing a quote changes
            // the object path.
            string checkPrinter = "win32_printer.DeviceId='" + PrinterName + "'";
            ManagementObject mo = new ManagementObject(checkPrinter);
            // Get loads the object's properties from WMI and throws if no printer has this
            // DeviceId.
            mo.Get();
            // A null property value converts to 0, which GetPrinterStatus labels as ready.
            return Convert.ToInt32((mo.Properties["PrinterStatus"].Value));
        }
    }
}
