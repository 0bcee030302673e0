/*
 * Renders receipt layouts into BMP files and returns the file name, so a caller can send the image
 * to a printer. The input is a message of lines, where each line holds brace-delimited attribute
 * blocks, each followed by its text. Each render method splits the message on newlines and each
 * line on '{', reads comma-separated key:value pieces by substring matching, converts positions to
 * pixels through getSizeByDpi, and draws text, bar or QR codes and base64 images onto a white
 * Bitmap. The printer-specific methods first call getNeedInfo, which walks the same message
 * without drawing to size the image, count product rows and find the most negative left offset.
 * PRINT_DPI, SYSTEM_DPIX, SYSTEM_DPIY and PRODUCT_SPACE are static, so constructors and render
 * calls change them for every instance; a PRINT_DPI above 0 selects printer-DPI arithmetic, while
 * 0 falls back to the system values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using System.Drawing.Printing;
using Newtonsoft.Json.Linq;
using System.Drawing;
using ZXing;
using QRCoder;
using System.Drawing.Imaging;
using PaymentAPI;

namespace Print
{
    /// <summary>
    /// A render call depends on the DPI fields being set first, either by one of the constructors
    /// or by assigning the public static fields directly, because every size and position is
    /// derived from them.
    /// </summary>
    public class ImagePrint
    {
        /// <summary>
        /// Printer resolution in dots per inch. The named-printer constructors read it from the
        /// printer and the parameterless constructor resets it to 0; any value above 0 makes the
        /// render methods compute sizes with it, and 0 sends them to the SYSTEM_DPIX/SYSTEM_DPIY
        /// branches.
        /// </summary>
        public static int PRINT_DPI = 0;
        /// <summary>
        /// Horizontal DPI used when PRINT_DPI is 0. The parameterless constructor sets it, and
        /// getPrintImage(pageWidth, message) computes a non-zero width only when it or SYSTEM_DPIY
        /// is above 0.
        /// </summary>
        public static int SYSTEM_DPIX = 0;
        /// <summary>
        /// SYSTEM_DPIY is the vertical counterpart used for heights and y positions in the fallback
        /// branches. PRODUCT_SPACE holds the gap last added between two product rows; getNeedInfo
        /// and the render methods overwrite it on each index change, so after a call it reflects
        /// only the final change.
        /// </summary>
        public static int SYSTEM_DPIY = 0, PRODUCT_SPACE = 0;
        /// <summary>
        /// Every render method saves to this path and overwrites it on each call. A relative name,
        /// such as the default, resolves against the process's current directory.
        /// </summary>
        public string TEMP_IMAGE_NAME = "printImage.bmp";
        /// <summary>
        /// Default font family. It is used when a fragment has no fontName key, and it is used for
        /// every font built by getNeedInfo, getPrintImageForWJPrinter and getPrintImageForTLDAPS.
        /// </summary>
        public static string FONT = "宋体";
        /// <summary>
        /// Left shift in layout units, recomputed by getPrintImageForTLD, getPrintImageForFENTAREL,
        /// getPrintImageForWJPrinter and getPrintImageForTLDAPS from getNeedInfo's widest negative
        /// left, so the most negative left lands at 0. For a minimum left of -0.5, getNeedInfo
        /// reports 40 and this becomes 0.5, and (-0.5 + 0.5) × 80 = 0.
        /// </summary>
        public double LEFT_SPACE = 0;

        /// <summary>
        /// Reads the X resolution of the last entry in the named printer's resolution list into the
        /// shared PRINT_DPI. SYSTEM_DPIX and SYSTEM_DPIY are left as they were.
        /// </summary>
        public ImagePrint(string printerName)
        {
            PrinterSettings settings = new PrinterSettings();
            settings.PrinterName = printerName;
            // The list must contain at least one entry; with an empty list the index becomes -1
            // and the lookup throws. Only X is kept, and later code uses PRINT_DPI for both
            // horizontal and vertical conversion.
            int dpi = settings.PrinterResolutions[settings.PrinterResolutions.Count - 1].X;
            PRINT_DPI = dpi;
        }

        /// <summary>
        /// Performs the same DPI lookup as the single-argument constructor and also stores a custom
        /// output path in TEMP_IMAGE_NAME, which affects this instance only.
        /// </summary>
        public ImagePrint(string printerName,
            string imageName)
        {
            //方法2：获取打印机最大dpi
            PrinterSettings settings = new PrinterSettings();
            settings.PrinterName = printerName;
            int dpi = settings.PrinterResolutions[settings.PrinterResolutions.Count - 1].X;
            PRINT_DPI = dpi;
            TEMP_IMAGE_NAME = imageName;
        }

        /// <summary>
        /// Switches every instance to the fallback path. PRINT_DPI 0 makes the render methods use
        /// SYSTEM_DPIX and SYSTEM_DPIY, which are both set to 230 here.
        /// </summary>
        public ImagePrint()
        {
            PRINT_DPI = 0;
            SYSTEM_DPIX = 230;
            SYSTEM_DPIY = 230;
        }

        /// <summary>
        /// Returns the first installed GDI+ image encoder whose MIME type matches, or null when
        /// none matches. The render methods pass the result straight to Image.Save.
        /// </summary>
        private static ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            int j;
            ImageCodecInfo[] encoders;
            encoders = ImageCodecInfo.GetImageEncoders();
            for (j = 0; j < encoders.Length; ++j)
            {
                // This is an exact, case-sensitive string comparison, so the caller must pass the
                // lowercase form the encoders report, such as image/bmp.
                if (encoders[j].MimeType == mimeType)
                    return encoders[j];
            }
            return null;
        }

        //公式如下：cm/2.54 *DPI=pixel
        /// <summary>
        /// 厘米和像素间的转换
        /// </summary>
        /// <param name="size">要转换的厘米单位</param>
        /// <param name="dpi">dpi值</param>
        /// <returns>根据厘米和dpi转换好的像素</returns>
        public static int getSizeByDpi(double size, int dpi)
        {
            // Floors instead of rounding: 5.8 cm at 203 dpi gives 5.8 / 2.54 × 203 = 463.5 and
            // returns 463. Callers store values in hundredths and pass them divided by 100.0. A
            // dpi of 0 always yields 0.
            return (int)Math.Floor(size / 2.54 * dpi);
        }

        /// <summary>
        /// Returns true when the text contains at least one character from U+4E00 to U+9FBB. The
        /// render methods use it to choose the wider spacing and the wrapping rules. A null
        /// argument makes Regex.IsMatch throw.
        /// </summary>
        public bool CheckStringChineseReg(string text)
        {
            var regChinese = @"[\u4e00-\u9fbb]";
            return Regex.IsMatch(text, regChinese);
        }

        /// <summary>
        /// Estimates display width as half the byte count of the string in Encoding.Default, whose
        /// code page depends on the platform and system settings. Under a code page that stores
        /// each CJK character in two bytes and each ASCII character in one, two CJK characters plus
        /// two digits give 6 bytes and return 3. Odd byte counts are truncated by the integer
        /// division.
        /// </summary>
        public int getRealStrLength(string str)
        {
            byte[] sarr = System.Text.Encoding.Default.GetBytes(str);
            int l = sarr.Length;
            return l / 2;
        }

        //transform json string  to bitmap ,  then save
        public string getPrintImage(String pageWidth, String pageHeight, String message)
        {
            //目标图像
            int width = getSizeByDpi(double.Parse(pageWidth), PRINT_DPI);
            // Both page dimensions are centimetre strings, parsed with the current culture and
            // converted at PRINT_DPI, so this overload needs a printer-DPI constructor; with
            // PRINT_DPI 0 both sizes are 0 and new Bitmap rejects them. The message is scanned
            // once, drawing text as it goes and remembering one bar code and one QR code, which
            // are drawn after the scan, on top of the text.
            int height = getSizeByDpi(double.Parse(pageHeight), PRINT_DPI);
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            //设置背景颜色
            graph.Clear(Color.White);

            // codeStr, top and left keep only the last barcode fragment seen anywhere in the
            // message; earlier barcode fragments are overwritten.
            string codeStr = "";
            int top = 0;
            int left = 0;
            // isqrcode and qrcodeStr come from a line that has a '$' but no '{'. The last such
            // line wins, and its position is read later from the text that follows it in the whole
            // message.
            bool isqrcode = false;
            string qrcodeStr = "";
            int qrtop = 0, qrcodeleft = 0;
            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                // Per-line values start at zero, so a line that never states fontSize draws no
                // text in this overload.
                int fontSize = 0;
                int top1 = 0;
                int left1 = 0;
                string message1 = item.Trim();
                string printtype = "";

                //qrcode print
                if (!item.Contains("{") && item.Contains("$"))
                {
                    isqrcode = true;
                    // qrcodeStr is the trimmed line after its first '$', so the line $ABC gives
                    // ABC.
                    qrcodeStr = message1.Substring(message1.IndexOf("$") + 1);
                }
                if (item.Contains("{") && item.Length > 0)
                {
                    // Splitting on '{' yields one fragment per attribute block. Text before the
                    // first '{' forms an extra fragment, which is skipped only when it is empty.
                    // In each fragment the keys come before the first '}' and the printable text
                    // follows it.
                    foreach (var ch in item.Split('{'))
                    {
                        if (ch != "" && ch.Length > 0)
                        {
                            string item2 = ch.Trim();
                            // msg is everything after the first '}' of the trimmed fragment. When
                            // there is no '}', IndexOf returns -1 and msg becomes the whole
                            // fragment.
                            string msg = item2.Substring(item2.IndexOf("}") + 1);
                            // Keys are recognised by substring tests in a fixed order, so a
                            // comma-separated piece containing both fontSize and top counts only
                            // as fontSize. Values run from just after the colon to the end of the
                            // piece.
                            foreach (var li in ch.Split(','))
                            {
                                if (li.Contains("fontSize"))
                                {
                                    // The fontSize value is expected in quotes. For the piece
                                    // "fontSize":"12" the colon is at index 10, so the substring
                                    // starts at 12 and has length 15 - 1 - 12 = 2, giving 12.
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2))));
                                }
                                else if (li.Contains("top"))
                                {
                                    // top and left are stored in hundredths by multiplying by 100,
                                    // so top 1.5 becomes 150 and is later converted with
                                    // getSizeByDpi(150 / 100.0, PRINT_DPI).
                                    top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 100);
                                }
                                else if (li.Contains("left"))
                                {
                                    left1 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 100);
                                }
                                else if (li.Contains("printtype"))
                                {
                                    // printtype must be the fragment's last key, right before '}'.
                                    // For "printtype":"barcode"}$123 the colon is at 11 and the
                                    // '}' at 21, so the substring from 13 with length 21 - 1 - 11
                                    // - 2 = 7 is barcode.
                                    printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        if (msg.Contains("$"))
                                        {
                                            // The code text is what follows the first '$' of the
                                            // fragment text, or the whole text when there is no
                                            // '$'. The fragment's top and left become the barcode
                                            // position.
                                            codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        }
                                        else
                                        {
                                            codeStr = msg;
                                        }

                                        top = top1;
                                        left = left1;
                                    }
                                }
                            }
                            // Text is drawn immediately in bold Arial at twice the parsed size.
                            // Fragments without a fontSize key, and the barcode fragment itself,
                            // draw nothing. Math.Abs turns negative positions into their positive
                            // counterparts.
                            if (!printtype.Equals("barcode") && fontSize != 0)
                            {
                                graph.DrawString(msg, new Font("Arial", fontSize * 2, FontStyle.Bold), Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi(Math.Abs(top1) / 100.0, PRINT_DPI));
                            }
                        }
                    }
                }
            }
            // The bitmap from CreateEAN13Code, built with the Magnify, Heigth and FontSize values
            // set below, is scaled into a fixed 300 by 100 pixel rectangle at the remembered
            // position, whatever the DPI.
            if (codeStr != "")
            {
                CreateEAN13Code er = new CreateEAN13Code();
                er.Magnify = 2;
                er.Heigth = 100;
                er.FontSize = 20;
                Bitmap bmp = er.GetCodeImage(codeStr);
                graph.DrawImage(bmp, new Rectangle((getSizeByDpi(Math.Abs(left) / 100.0, PRINT_DPI)), (getSizeByDpi(Math.Abs(top) / 100.0, PRINT_DPI)), 300, 100));

            }
            // The QR position comes from the message text right after the first occurrence of the
            // QR content plus one separator character, split on '@'. With page height 8 and the
            // text 2@1, qrtop = 800 - 200 = 600 and qrcodeleft = 100. These are used as raw
            // pixels, not passed through getSizeByDpi; when the split does not give exactly two
            // parts, the QR lands at 0,0.
            if (isqrcode && qrcodeStr.Length > 0)
            {
                //取出网址
                string htt = message.Substring(message.IndexOf(qrcodeStr) + qrcodeStr.Length + 1);
                string[] stt = htt.Split('@');
                if (stt.Length == 2)
                {
                    qrtop = Convert.ToInt32(double.Parse(pageHeight) * 100) - Convert.ToInt32(double.Parse(stt[0]) * 100);
                    qrcodeleft = Convert.ToInt32(double.Parse(stt[1]) * 100);
                }
                // The output of CreateQRCode.code is scaled into a fixed 100 by 100 pixel square,
                // regardless of the bitmap's own size.
                Bitmap qr = CreateQRCode.code(qrcodeStr, 8, 2, 1, 1, false);
                graph.DrawImage(qr, new Rectangle(qrcodeleft, qrtop, 100, 100));

            }
            //灰度
            image = ImageTransform.OtsuThreshold(ImageTransform.RgbToGrayScale(image));
            // These encoder settings apply to the bitmap returned by the grayscale and Otsu
            // threshold pass just above, which image now refers to. The BMP encoder receives a
            // Quality value of 24.
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");

            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            System.Drawing.Imaging.EncoderParameter ep2 = new System.Drawing.Imaging.EncoderParameter(enc, (long)24);
            ep.Param[0] = ep2;
            // Saving replaces any file at TEMP_IMAGE_NAME. The returned string is that same path,
            // so repeated calls on one instance reuse one file.
            image.Save(TEMP_IMAGE_NAME, ici, ep);
            graph.Dispose();
            image.Dispose();
            return TEMP_IMAGE_NAME;
        }

        /// <summary>
        /// Returns the largest index value found in any fragment of any line, or -1 when no
        /// fragment has an index key; for index values 0, 1, 1, 2 it returns 2. Values are parsed
        /// as doubles and converted with Convert.ToInt32, which rounds half to even, so 2.5 becomes
        /// 2.
        /// </summary>
        private static int getMaxIndex(string message)
        {
            int maxIndex = -1;
            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                int index1 = -1;
                if (item.Contains("{") && item.Length > 0)
                {
                    foreach (var ch in item.Split('{'))
                    {
                        if (ch != "" && ch.Length > 0)
                        {
                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                // The key test is a plain substring match on index, and the value
                                // runs from after the colon to the end of the piece. index
                                // therefore has to be followed by another key, not by '}' and the
                                // text.
                                if (li.Contains("index"))
                                {
                                    index1 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))));
                                    if (index1 > maxIndex)
                                    {
                                        maxIndex = index1;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Pre-scans the message without drawing and returns five ints: [0] image height in pixels,
        /// [1] getMaxIndex + 1, [2] 1 when a barcode's text after '$' is undefined, [3] the largest
        /// magnitude of a negative left × 80, and [4] rowWithAdd divided by [1]. fontAdd and
        /// rowSpaceAdd should match what the render method uses later, so that the reserved height
        /// fits the drawn gaps. The method also overwrites the shared PRODUCT_SPACE.
        /// </summary>
        private static int[] getNeedInfo(string message, int fontAdd, int rowSpaceAdd)
        {
            // The array starts zeroed, so flag [2] stays 0 unless an undefined barcode appears.
            int[] retArray = new int[5];
            int maxTop = 0;
            // pdtCount is the highest index. Reaching it ends the first pass over product rows,
            // after which the gaps switch from measured top differences to font heights.
            int pdtCount = getMaxIndex(message);
            int addTop = 0;
            int rowWithAdd = 0;
            int withSpace = 0;
            // isfirst stays true while the first run of product indexes is read. Once the fragment
            // whose index equals pdtCount is seen, it stays false for the rest of the message.
            bool isfirst = true;
            String[] parms = message.Split('\n');
            int headeroffset = 0;
            int bodyoffset = 0;
            int index3 = 0;
            // index is a fixed 9999 that serves only as a sentinel, which maxPdtTop is compared
            // against.
            int index = 9999;
            int pdtTop = 0;
            // maxPdtTop is the largest top among fragments sharing the current index during the
            // first pass. pdtTop is the top of the previous fragment.
            int maxPdtTop = 0;
            // top is the top of the last fragment whose isnewline value was not true. Fragments
            // that start a new visual row reuse it.
            int top = 0;
            //答题第二三行有} 一四行是 营业员***** 和 余额******4
            foreach (var item in parms)
            {
                // These values reset per line but not per fragment. A fragment on a new line
                // without a top key counts as top 0, while within a line a missing key keeps the
                // previous fragment's value.
                int top1 = 0;
                int index2 = -1;
                int left = 0;
                int fontSize = 0;
                string message1 = item.Trim();
                // Lines containing 营业员 or }余额 are left out of the height, the counts and the
                // offsets entirely. The render methods draw them in a separate branch.
                if (item.Contains("营业员") || item.Contains("}余额"))
                {
                    continue;
                }
                if (item.Contains("{") && item.Length > 0)
                {
                    foreach (var ch in item.Split('{'))
                    {
                        if (ch != "" && ch.Length > 0)
                        {
                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                // The quoted key tests here require the exact "key": form, so they
                                // match more strictly than the bare tests in getPrintImage and
                                // getPrintImageForWJPrinter.
                                if (li.Contains("\"fontSize\":"))
                                {
                                    // fontAdd is added after parsing, so a fontSize of 10 with
                                    // fontAdd 2 is measured as 12.
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                }
                                else if (li.Contains("\"top\":"))
                                {
                                    // top is scaled by 60 and made non-negative, and with
                                    // PRINT_DPI above 0 it is then converted once with
                                    // getSizeByDpi. For example, top 2 gives 120, and at 203 dpi
                                    // 1.2 / 2.54 × 203 = 95.9, floored to 95. maxTop keeps the
                                    // largest such value.
                                    top1 = Math.Abs(Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60));
                                    if (PRINT_DPI > 0)
                                    {
                                        top1 = getSizeByDpi((top1) / 100.0, PRINT_DPI);
                                    }
                                    if (top1 > maxTop)
                                    {
                                        maxTop = top1;
                                    }

                                }
                                else if (li.Contains("\"left\":"))
                                {
                                    // left is scaled by 80 without conversion. Only negative
                                    // values matter here, and withSpace keeps the largest
                                    // magnitude, so lefts of -0.25 and -0.5 leave 40.
                                    left = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1)))*80)  ;
                                    
                                    if ((left < 0) && (Math.Abs(left) > withSpace))
                                    {
                                        withSpace = Math.Abs(left);
                                    }

                                }
                                else if (li.Contains("\"index\":"))
                                {
                                    // The index key must come after top and fontSize in the
                                    // fragment, because the spacing logic below uses the top1 and
                                    // fontSize already parsed from the same fragment.
                                    index2 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))));
                                    if (index2 > 0 && index3 != index2)
                                    {
                                        bodyoffset++;
                                        headeroffset = fontSize;
                                    }
                                    // rowWithAdd counts fragments that share the previous
                                    // fragment's index but sit at a different top, which are extra
                                    // text rows within one product.
                                    if (index2 == index3 && top1 != pdtTop)
                                    {
                                        rowWithAdd++;
                                    }
                                    //实现多行打印区分开，目前流行产品适配是最多三行文字，超行话需要计算换行后高度
                                    if (isfirst && index2 > -1 && index3 == index2)
                                    {
                                        // During the first pass the largest top within the current
                                        // product is remembered, so the gap to the next product
                                        // can be measured from it.
                                        maxPdtTop = maxPdtTop < top1 ? top1 : maxPdtTop;
                                    }
                                    if (isfirst)
                                    {
                                        // On each switch to a new positive index during the first
                                        // pass, the gap is maxPdtTop minus the new fragment's top
                                        // plus rowSpaceAdd. With maxPdtTop 190, a new top of 95
                                        // and rowSpaceAdd 5, addTop grows by 100. No gap is added
                                        // until a product fragment with a positive top has been
                                        // recorded.
                                        if (index2 > 0 && index3 != index2 && maxPdtTop > 0 && maxPdtTop != index)
                                        {
                                            //计算产品之间的距离
                                            PRODUCT_SPACE = maxPdtTop - top1 + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    else
                                    {
                                        //算上字体大小的实际产品间距
                                        if (index2 > 0 && index3 != index2 && maxPdtTop > 0 && maxPdtTop != index)
                                        {
                                            // After the first pass the gap is the line spacing in
                                            // pixels of bold FONT at the current size, plus
                                            // rowSpaceAdd, so it depends on the fonts available on
                                            // the machine.
                                            PRODUCT_SPACE = new Font(FONT, fontSize, FontStyle.Bold).Height + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    // Reaching the highest index ends the first pass; every later
                                    // index change uses the font-height gap.
                                    if (index2 == pdtCount && index2 > -1)
                                    {
                                        isfirst = false;
                                    }
                                    //index记录
                                    index3 = index2;
                                }
                                else if (li.Contains("\"isnewline\":"))
                                {
                                    // The value is taken raw after the colon and must be exactly
                                    // true, with no quotes and no trailing '}' text. A new row
                                    // reuses the last saved top and adds one bold FONT line height
                                    // at size 10 + fontAdd; any other value saves the current top
                                    // instead.
                                    string newline = li.Substring(li.IndexOf(":") + 1);
                                    if (newline.Equals("true"))
                                    {
                                        top1 = top;
                                        addTop += new Font(FONT, 10 + fontAdd, FontStyle.Bold).Height;
                                    }
                                    else
                                    {
                                        top = top1;
                                    }
                                }
                                else if (msg.Contains("Image") && li.Contains("\"height\":"))
                                {
                                    // For fragments whose text contains Image, the height key
                                    // reserves height × 80 extra units, so a height of 1.2 adds
                                    // 96.
                                    int imgH1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 80);
                                    addTop += imgH1;
                                }
                                else if (li.Contains("\"printtype\":"))
                                {
                                    // Uses the same printtype slicing as the render methods. Only
                                    // a barcode whose text after '$' is exactly undefined sets
                                    // flag [2], and that flag later lowers the height by 150
                                    // units.
                                    string printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        string codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        if (codeStr.Equals("undefined"))
                                        {
                                            retArray[2] = 1;
                                        }
                                    }
                                }
                            }

                            // pdtTop records this fragment's top for the same-index row test on
                            // the next fragment.
                            pdtTop = top1;

                        }
                    }

                }
            }
            // [1] re-scans the message through getMaxIndex, so it equals pdtCount + 1. It is 0
            // when there are no index keys, and [4] then falls back to 0 instead of dividing by
            // zero.
            retArray[1] = getMaxIndex(message) + 1;
            retArray[3] = withSpace;
            retArray[4] = retArray[1] > 0 ? rowWithAdd / retArray[1] : 0;
            // The height is maxTop plus all accumulated spacing, treated as hundredths and
            // converted at PRINT_DPI, or at SYSTEM_DPIY when PRINT_DPI is 0. With maxTop 300,
            // addTop 50 and 203 dpi, 3.5 / 2.54 × 203 = 279.7, which gives 279. An undefined
            // barcode takes 150 off first. When both DPIs are 0 the result is 0.
            if (retArray[2] == 1)
            {
                if (PRINT_DPI > 0)
                {
                    retArray[0] = getSizeByDpi((maxTop + addTop - 150) / 100.0, PRINT_DPI);
                }
                else
                {
                    retArray[0] = getSizeByDpi((maxTop + addTop - 150) / 100.0, SYSTEM_DPIY);
                }
            }
            else
            {
                if (PRINT_DPI > 0)
                {
                    retArray[0] = getSizeByDpi((maxTop + addTop) / 100.0, PRINT_DPI);
                }
                else
                {
                    retArray[0] = getSizeByDpi((maxTop + addTop) / 100.0, SYSTEM_DPIY);
                }
            }
            return retArray;
        }

        /// <summary>
        /// Draws at SYSTEM_DPIX and SYSTEM_DPIY only. Unlike the three-argument overload, it
        /// attempts to draw every non-barcode fragment, and it renders the barcode fragment as a QR
        /// code instead of a bar code; the '$'-only QR lines are not handled here.
        /// </summary>
        public string getPrintImage(String pageWidth, String message)
        {
            int width = 0, height = 0;
            //目标图像宽度计算
            if (SYSTEM_DPIX > 0 || SYSTEM_DPIY > 0)
            {
                // The width is computed only when a system DPI is set. Otherwise it stays 0 and
                // new Bitmap throws, so this overload needs SYSTEM_DPIX, for example from the
                // parameterless constructor.
                width = getSizeByDpi(double.Parse(pageWidth), SYSTEM_DPIX);              
            }
            //获取需要的内容和高度
            height = getNeedInfo(message, 0, 0)[0];
            // The height comes from getNeedInfo with no font or spacing adjustment. When PRINT_DPI
            // is above 0, that height uses the printer DPI even though this overload draws at
            // system DPI.
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            //设置背景颜色
            graph.Clear(Color.White);
            //解析每行数据
            string codeStr = "";
            int top = 0;
            int left = 0;
            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                int fontSize = 0;
                int top1 = 0;
                int left1 = 0;
                string message1 = item.Trim();
                string printtype = "";
                if (item.Contains("{") && item.Length > 0)
                {
                    foreach (var ch in item.Split('{'))
                    {
                        // Fragments made only of whitespace are skipped here, whereas the
                        // three-argument overload skips only empty ones.
                        if (ch.Trim() != "" && ch.Length > 0)
                        {
                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                if (li.Contains("fontSize"))
                                {
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2))));
                                }
                                else if (li.Contains("top"))
                                {
                                    top1 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 100);
                                }
                                else if (li.Contains("left"))
                                {
                                    left1 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 100);
                                }
                                else if (li.Contains("printtype"))
                                {
                                    printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        // The barcode text is taken after the first '$'. With no
                                        // '$', IndexOf gives -1 and the whole text is used.
                                        codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        top = top1;
                                        left = left1;
                                    }
                                }
                            }
                            // Non-barcode text is drawn in bold Arial at twice the parsed size. A
                            // fragment without fontSize therefore reaches new Font with size 0,
                            // which the constructor rejects, so each drawn fragment needs that
                            // key.
                            if (!printtype.Equals("barcode"))
                            {
                                graph.DrawString(msg, new Font("Arial", fontSize * 2, FontStyle.Bold), Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi(Math.Abs(top1) / 100.0, SYSTEM_DPIY));
                            }
                        }
                    }
                }
            }
            // The last barcode fragment seen is drawn as a QR code in a fixed 100 by 100 pixel
            // square at its converted position.
            if (codeStr.Length > 0)
            {
                Bitmap bmp = CreateQRCode.code(codeStr, 8, 2, 1, 1, false);
                graph.DrawImage(bmp, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, SYSTEM_DPIX), getSizeByDpi(Math.Abs(top) / 100.0, SYSTEM_DPIX), 100, 100));
            }
            //灰度
            image = ImageTransform.OtsuThreshold(ImageTransform.RgbToGrayScale(image));
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");
            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            // This overload saves with a Quality value of 1 instead of 24, after the same
            // grayscale and Otsu threshold pass.
            System.Drawing.Imaging.EncoderParameter ep2 = new System.Drawing.Imaging.EncoderParameter(enc, (long)1);
            ep.Param[0] = ep2;
            image.Save(TEMP_IMAGE_NAME, ici, ep);

            graph.Dispose();
            image.Dispose();
            return TEMP_IMAGE_NAME;
        }

        /// <summary>
        /// Takes the page width in centimetres and pre-scans the message with getNeedInfo. It then
        /// draws three kinds of line in message order: the 营业员/}余额 lines from their first blocks;
        /// ordinary fragment lines with product gaps, URL chunking, Chinese wrapping, images and a
        /// trailing QR code; and brace-less lines stacked under the previous text. supMidOfPrint
        /// switches text to rectangle drawing with the parsed alignment. The drawing is converted
        /// to one bit per pixel and saved.
        /// </summary>
        public string getPrintImageForTLD(String pageWidth, String message, bool supMidOfPrint, int fontAdd, double leftAddSpace, int rowSpaceAdd, FontStyle fontStyle)
        {
            int width = 0, height = 0, ph = -1;
            bool codeStrIsUndefined = false;
            //目标图像宽度和高度计算
            if (PRINT_DPI > 0)
            {
                // With a printer DPI the width is the page width converted by getSizeByDpi. In the
                // fallback it is a flat 80 pixels per centimetre, so 5.8 gives 464 whatever
                // SYSTEM_DPIX holds.
                width = getSizeByDpi(double.Parse(pageWidth), PRINT_DPI);
            }
            else if (SYSTEM_DPIX > 0 || SYSTEM_DPIY > 0)
            {
                width = (int)(double.Parse(pageWidth) * 10 * 8);
            }
            //获取需要的内容/开票商品行数/左侧空大小
            int[] re = getNeedInfo(message, fontAdd, rowSpaceAdd);
            // ph is the highest product index. LEFT_SPACE converts getNeedInfo's widest negative
            // left back out of × 80 units, so adding it to every left moves the leftmost fragment
            // to 0. The height gets 120 extra pixels beyond the pre-scan estimate.
            ph = re[1] - 1;
            LEFT_SPACE = re[3] / 80.0;
            height = re[0] + 120;
            // isFirstIndex mirrors getNeedInfo's first-pass flag, so the gaps added while drawing
            // follow the same rules as the gaps reserved in the height.
            bool isFirstIndex = true;
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            //设置背景颜色
            graph.Clear(Color.White);
            //解析每行数据
            string codeStr = "";
            // top is shared by two uses: it holds the pending barcode position, and through
            // isnewline it holds the last saved top for new-row fragments. left holds the
            // barcode's left.
            int top = 0;
            int left = 0;
            //发票查验二维码的开始Index
            int billTop = 0;
            // billTop starts at 0 and urlTop at -1, so they differ until a URL fragment sets
            // urlTop. After that, the 20-character chunking applies when the URL's top equals the
            // top recorded for an earlier 开票网址 label, or 0 when there was none.
            int urlTop = -1;
            //记录产品栏的index值
            int index = -1;
            // pcount is the index of the previous index-bearing fragment, and Maxindex is the
            // largest top within the first product run; they play the roles of index3 and
            // maxPdtTop in getNeedInfo.
            int pcount = 0;
            // addTop accumulates every vertical shift so far (product gaps, new rows, wrapped
            // lines and images) and is added to each later y, so content pushes everything below
            // it down.
            int addTop = 0;
            int Maxindex = 0;
            // Maxtop is the extra height taken by the last chunked URL, (chunks - 1) × chunk
            // length. It is added to the y of later normal text, and each new URL replaces it
            // rather than adding to it.
            int Maxtop = 0;
            // txttop, txtleft and fontsize remember the last placed fragment's position and size,
            // so brace-less lines can be stacked beneath it.
            int txttop = 0, txtleft = 0, fontsize = 0;
            // needdraw is set by a barcode fragment and checked after the fragment loop of the
            // same line.
            bool needdraw = false;
            // One StringFormat serves the whole call. An alignment set by one fragment stays in
            // force for every later rectangle-drawn fragment until another alignment key changes
            // it.
            StringFormat sf = new System.Drawing.StringFormat();  //实例化一个字符串格式对象   
            #region
            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                // fontSize, top1 and left1 reset per line but carry over between fragments of the
                // same line, so a missing key reuses the previous fragment's value.
                int fontSize = 0;
                int top1 = 0;
                //保证开票信息的新一行的left值是统一的
                int left1 = 0;
                string message1 = item.Trim();
                string printtype = "";
                string newline = "";
                // fontName is reset for each line but not between the fragments of a line. A
                // fragment without fontName inherits the previous fragment's font on the same
                // line, and the first fragment falls back to FONT.
                string fontName = "";
                string img64 = "";
                string alaiment = "";
                string alaimenth = "";
                // width5 and height5 are per line too, so a fragment without a width key keeps the
                // previous fragment's width for its alignment box and wrapping.
                int width5 = 0;
                int height5 = 0;
                //营业员一行设置不同的左间距值
                if (item.Contains("营业员") || item.Contains("}余额"))
                {
                    // These lines get no product gaps, URLs or codes. width1 holds their alignment
                    // box width.
                    int width1 = 0;
                    int height1 = 0;
                    if (item.Contains("{") && item.Length > 0)
                    {
                        string[] s = item.Split('{');
                        // Only lines with at least three '{' parts are drawn, and only parts 0 to
                        // 2 are read. Part 0 is the text before the first '{' and is skipped when
                        // blank, so at most the first two attribute blocks are drawn and the rest
                        // are ignored.
                        if (s.Length >= 3)
                        {
                            // top3 and left3 start at -9999, so the first fragment's top differs
                            // and the overlap test ends before a Font is built with the initial fs
                            // of 0.
                            int top3 = -9999, left3 = -9999, fs = 0;
                            string txt = "";
                            for (int i = 0; i < 3; i++)
                            {
                                var ch = s[i];
                                if (ch.Trim() != "" && ch.Length > 0)
                                {
                                    string item2 = ch.Trim();
                                    string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                                    foreach (var li in ch.Split(','))
                                    {
                                        if (li.Contains("\"fontSize\":"))
                                        {
                                            fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                        }
                                        else if (li.Contains("\"top\":"))
                                        {
                                            // Unlike getNeedInfo, top is not passed through
                                            // Math.Abs here; the sign is dropped later, when y is
                                            // computed from Math.Abs(top1 + addTop).
                                            top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                            if (PRINT_DPI > 0)
                                            {
                                                top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                            }
                                        }
                                        else if (li.Contains("\"left\":"))
                                        {
                                            // left includes the LEFT_SPACE shift and the caller's
                                            // leftAddSpace before scaling by 80, so left 1.0 with
                                            // LEFT_SPACE 0.5 and leftAddSpace 0.2 gives 136.
                                            left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                        }
                                        else if (li.Contains("\"width\":"))
                                        {
                                            // width and height are scaled by 80 and used as pixel
                                            // sizes; width1 is the alignment box width when
                                            // supMidOfPrint is on.
                                            width1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 80);
                                        }
                                        else if (li.Contains("\"height\":"))
                                        {
                                            height1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 80);
                                        }
                                        else if (li.Contains("\"HorAlignment\":"))
                                        {
                                            alaiment = li.Substring(li.IndexOf(":") + 1);
                                            // The first and last characters are stripped as
                                            // quotes. If this key is the last one before '}', the
                                            // value keeps extra characters, which matches none of
                                            // Left, Center or Right and falls back to Near.
                                            alaiment = alaiment.Substring(1, alaiment.Length - 2);
                                            if (alaiment.Equals("Left"))
                                            {
                                                sf.Alignment = StringAlignment.Near;
                                            }
                                            else if (alaiment.Equals("Center"))
                                            {
                                                sf.Alignment = StringAlignment.Center;
                                            }
                                            else if (alaiment.Equals("Right"))
                                            {
                                                sf.Alignment = StringAlignment.Far;
                                            }
                                            else
                                            {
                                                sf.Alignment = StringAlignment.Near;
                                            }
                                        }
                                        else if (li.Contains("\"VertAligment\":"))
                                        {
                                            // VertAligment is matched with exactly this spelling.
                                            // Top, Center and Bottom map to Near, Center and Far,
                                            // and anything else maps to Near.
                                            alaimenth = li.Substring(li.IndexOf(":") + 1);
                                            alaimenth = alaimenth.Substring(1, alaimenth.Length - 2);
                                            if (alaimenth.Equals("Top"))
                                            {
                                                sf.LineAlignment = StringAlignment.Near;
                                            }
                                            else if (alaimenth.Equals("Center"))
                                            {
                                                sf.LineAlignment = StringAlignment.Center;
                                            }
                                            else if (alaimenth.Equals("Bottom"))
                                            {
                                                sf.LineAlignment = StringAlignment.Far;
                                            }
                                            else
                                            {
                                                sf.LineAlignment = StringAlignment.Near;
                                            }
                                        }
                                        else if (li.Contains("\"fontName\":"))
                                        {
                                            fontName = li.Substring(li.IndexOf(":") + 1);
                                            // fontName is the quoted value with its first and last
                                            // characters removed.
                                            fontName = fontName.Substring(1, fontName.Length - 2);
                                        }
                                    }
                                    if (fontName == "")
                                    {
                                        fontName = FONT;
                                    }
                                    //解决中文字符串换行问题
                                    if (CheckStringChineseReg(msg) | (CheckStringChineseReg(txt)))
                                    {
                                        // On the same top as the previous fragment, the text is
                                        // pushed right so it starts at least (previous length + 1)
                                        // font heights after the previous fragment's left,
                                        // measured with the previous fragment's font size. With a
                                        // 4-character previous text, height 20 and previous left
                                        // 100, a left of 130 gives a gap of 30 < 100 and becomes
                                        // 130 + 100 - 30 = 200.
                                        if ((top1 == top3) && (left1 - left3 < new Font(fontName, fs, fontStyle).Height * (txt.Length + 1)))
                                        {
                                            left1 += new Font(fontName, fs, fontStyle).Height * (txt.Length + 1) - (left1 - left3);
                                        }
                                    }
                                    else
                                    {
                                        // For text without Chinese characters, half a font height
                                        // per character is assumed: height × (length / 2 + 1) with
                                        // integer halving, so 5 characters at height 20 need 60.
                                        if ((top1 == top3) && (left1 - left3 < new Font(fontName, fs, fontStyle).Height * ((txt.Length / 2) + 1)))
                                        {
                                            left1 += new Font(fontName, fs, fontStyle).Height * ((txt.Length / 2) + 1) - (left1 - left3);
                                        }
                                    }
                                    // These remember the fragment just placed, including any push
                                    // to the right, for the next overlap test and for brace-less
                                    // lines.
                                    top3 = top1;
                                    left3 = left1;
                                    txt = msg;
                                    fs = fontSize;
                                    txtleft = left1;
                                    txttop = top1;
                                    fontsize = fontSize;
                                    // Each fragment is drawn as soon as its keys are read. addTop
                                    // here is whatever earlier lines accumulated, because these
                                    // lines add none.
                                    if (PRINT_DPI > 0)
                                    {
                                        if (supMidOfPrint)
                                        {
                                            // Positions are divided by 100 and converted with
                                            // getSizeByDpi, and y uses the absolute value of top
                                            // plus addTop. Rectangle mode lays the text out in a
                                            // box width1 wide and one font line tall, using the
                                            // shared StringFormat.
                                            graph.DrawString((string)msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, PRINT_DPI), width1, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI)), (getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, PRINT_DPI)));
                                        }
                                    }
                                    else
                                    {
                                        if (supMidOfPrint)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, SYSTEM_DPIY), width1, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX)), (getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, SYSTEM_DPIY)));
                                        }
                                    }
                                }
                            }
                        }
                    }

                }

                else
                    if (item.Contains("{") && item.Length > 0)
                {
                    // left3 and top4 start at -9999, with txt2 empty and fs 0, so the first
                    // fragment of each line skips the overlap test before any Font of size 0 is
                    // built.
                    int left3 = -9999, top4 = -9999;
                    string txt2 = "";
                    int fs = 0;
                    // Each fragment is parsed, pushed clear of the previous fragment on the same
                    // top, and then drawn by the first rule that applies: undefined-barcode mode,
                    // URL, wrapped Chinese text, image, or plain text.
                    foreach (var ch in item.Split('{'))
                    {

                        if (ch.Trim() != "" && ch.Length > 0)
                        {

                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                if (li.Contains("\"fontSize\":"))
                                {
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                }

                                else if (li.Contains("\"top\":"))
                                {
                                    // Uses the same × 60 scaling and conversion as getNeedInfo, so
                                    // the drawn tops line up with the height reserved for them.
                                    top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                    if (PRINT_DPI > 0)
                                    {
                                        top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                    }
                                    //记录发票查验网址的位置
                                    if (msg.Equals("开票网址"))
                                    {
                                        // The label fragment's top is kept so that a URL at the
                                        // same top is cut into 20-character chunks instead of 28.
                                        billTop = top1;
                                    }
                                    // A URL fragment is any text containing http: or https:
                                    // without a '$'; its top is kept for the comparison with
                                    // billTop.
                                    if ((msg.Contains("http:") || msg.Contains("https:")) && !msg.Contains("$"))
                                    {
                                        urlTop = top1;
                                    }

                                }
                                else if (li.Contains("\"left\":"))
                                {
                                    left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                }
                                else if (li.Contains("\"index\":"))
                                {
                                    // Product gaps here repeat getNeedInfo's rules so the drawn
                                    // gaps match the reserved height. Fragments with the same
                                    // index raise Maxindex during the first pass, and each change
                                    // to a new positive index adds a gap to addTop.
                                    index = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))));
                                    //实现多行打印区分开，目前流行产品适配是最多三行文字，超行话需要计算换行后高度
                                    if (isFirstIndex && index > -1 && pcount == index)
                                    {
                                        Maxindex = Maxindex < top1 ? top1 : Maxindex;
                                    }
                                    if (isFirstIndex)
                                    {
                                        // The gap is Maxindex minus this fragment's top plus
                                        // rowSpaceAdd; the comparison with 9999 mirrors
                                        // getNeedInfo's sentinel test.
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            //计算产品之间的距离
                                            PRODUCT_SPACE = Maxindex - top1 + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    else
                                    {
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            // After the last product index has been reached, the
                                            // gap becomes the line height of FONT at this
                                            // fragment's size and style, plus rowSpaceAdd.
                                            PRODUCT_SPACE = new Font(FONT, fontSize, fontStyle).Height + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    // ph is the highest index from getNeedInfo, so both scans end
                                    // their first pass at the same product.
                                    if (index == ph && index > -1)
                                    {
                                        isFirstIndex = false;
                                    }
                                    pcount = index;
                                }
                                else if (li.Contains("\"isnewline\":"))
                                {
                                    // A bare true starts a new visual row at the last saved top
                                    // and adds one FONT line height at this fragment's size. Any
                                    // other value saves this fragment's top for later new-row
                                    // fragments.
                                    newline = li.Substring(li.IndexOf(":") + 1);
                                    if (newline.Equals("true"))
                                    {
                                        top1 = top;
                                        addTop += new Font(FONT, fontSize, fontStyle).Height;
                                    }
                                    else
                                    {
                                        top = top1;
                                    }
                                }
                                else if (li.Contains("\"width\":"))
                                {
                                    width5 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 80);
                                }
                                else if (li.Contains("\"height\":"))
                                {
                                    height5 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 80);
                                }
                                else if (li.Contains("\"printtype\":"))
                                {
                                    printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        // The code text follows the first '$'. A literal undefined
                                        // sets codeStrIsUndefined for the rest of the call. Every
                                        // later text fragment is then lifted by 150 units and
                                        // drawn by the plain branch, so URL chunking, Chinese
                                        // wrapping and images are not used after that point.
                                        codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        if (codeStr.Equals("undefined"))
                                        {
                                            codeStrIsUndefined = true;
                                        }
                                        // The barcode's own top and left become the position of
                                        // the QR code drawn after this line's fragments.
                                        top = top1;
                                        left = left1;
                                        needdraw = true;
                                    }
                                    else if (printtype.Equals("Image"))
                                    {
                                        // An Image fragment's text is its base64 data. If an
                                        // earlier fragment on this line had a positive top, the
                                        // image is placed 10 units below that fragment instead of
                                        // at its own top.
                                        img64 = msg.Trim();
                                        if (top4 > 0)
                                        {
                                            top1 = top4 + 10;
                                        }
                                    }
                                }
                                else if (li.Contains("\"fontName\":"))
                                {
                                    fontName = li.Substring(li.IndexOf(":") + 1);
                                    fontName = fontName.Substring(1, fontName.Length - 2);
                                }
                                else if (li.Contains("\"HorAlignment\":"))
                                {
                                    alaiment = li.Substring(li.IndexOf(":") + 1);
                                    alaiment = alaiment.Substring(1, alaiment.Length - 2);
                                    if (alaiment.Equals("Left"))
                                    {
                                        sf.Alignment = StringAlignment.Near;
                                    }
                                    else if (alaiment.Equals("Center"))
                                    {
                                        sf.Alignment = StringAlignment.Center;
                                    }
                                    else if (alaiment.Equals("Right"))
                                    {
                                        sf.Alignment = StringAlignment.Far;
                                    }
                                    else
                                    {
                                        sf.Alignment = StringAlignment.Near;
                                    }
                                }
                                else if (li.Contains("\"VertAligment\":"))
                                {
                                    alaimenth = li.Substring(li.IndexOf(":") + 1);
                                    alaimenth = alaimenth.Substring(1, alaimenth.Length - 2);
                                    if (alaimenth.Equals("Top"))
                                    {
                                        sf.LineAlignment = StringAlignment.Near;
                                    }
                                    else if (alaimenth.Equals("Center"))
                                    {
                                        sf.LineAlignment = StringAlignment.Center;
                                    }
                                    else if (alaimenth.Equals("Bottom"))
                                    {
                                        sf.LineAlignment = StringAlignment.Far;
                                    }
                                    else
                                    {
                                        sf.LineAlignment = StringAlignment.Near;
                                    }
                                }
                            }
                            if (fontName == "")
                            {
                                fontName = FONT;
                            }
                            //解决中文字符串换行问题
                            if (CheckStringChineseReg(msg) | CheckStringChineseReg(txt2))
                            {
                                // When either text contains Chinese characters, the required gap
                                // is the previous font height × getRealStrLength of the previous
                                // text, plus 8, and the push adds 5 more. With height 20, a
                                // previous text measuring 3, a previous left of 100 and a new left
                                // of 130, the gap of 30 < 68 gives 130 + 60 - 30 + 5 = 165.
                                if ((top1 == top4) && System.Math.Abs(left1 - left3) < new Font(fontName, fs, fontStyle).Height * getRealStrLength(txt2) + 8)
                                {
                                    left1 += (new Font(fontName, fs, fontStyle).Height * getRealStrLength(txt2)) - (left1 - left3) + 5;
                                }
                            }
                            else
                            {
                                // Without Chinese text the rule is height × (length / 2 + 1) with
                                // no margin, as in the 营业员 branch, but the gap is compared as an
                                // absolute value.
                                if ((top1 == top4) && System.Math.Abs(left1 - left3) < new Font(fontName, fs, fontStyle).Height * ((txt2.Length / 2) + 1))
                                {
                                    left1 += (new Font(fontName, fs, fontStyle).Height * ((txt2.Length / 2) + 1)) - (left1 - left3);
                                }
                            }
                            // These remember the placed fragment for the next overlap test on this
                            // line and for brace-less lines below.
                            top4 = top1;
                            left3 = left1;
                            txt2 = msg;
                            fs = fontSize;
                            txtleft = left1;
                            txttop = top1;
                            fontsize = fontSize;
                            // Barcode fragments draw nothing here; their QR code is drawn after
                            // the fragment loop.
                            if (!printtype.Equals("barcode"))
                            {
                                //去掉虚线
                                if (msg.Contains("----------"))
                                {
                                    // Any text containing a run of ten dashes is replaced by one
                                    // fixed dash line, so separators print at the same length
                                    // whatever the layout specified.
                                    msg = "-------------------------------------------------------------";
                                }
                                // The -150 matches the 150 units that getNeedInfo removed from the
                                // height when it saw the same undefined barcode.
                                if (codeStrIsUndefined)
                                {
                                    if (PRINT_DPI > 0)
                                    {
                                        if (supMidOfPrint)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, PRINT_DPI), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, PRINT_DPI));
                                        }
                                    }
                                    else
                                    {
                                        if (supMidOfPrint)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, SYSTEM_DPIY), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, SYSTEM_DPIY));
                                        }
                                    }

                                }
                                else if (msg.Contains("https:") || msg.Contains("http:"))
                                {
                                    //发票查验网址和实际网址分开打印
                                    int length = 0, number = 0;
                                    // The whole URL is cut into fixed-length chunks drawn one
                                    // below another, each offset by i × chunk length in top units.
                                    // A 45-character URL at 20 per chunk gives 45 / 20 + 1 = 3
                                    // chunks of 20, 20 and 5, and Maxtop 40. A length that is an
                                    // exact multiple produces an empty final chunk.
                                    if (billTop == urlTop)
                                    {
                                        //发票查验网址打印
                                        number = 20;
                                        length = msg.Length / number + 1;
                                        //记录网址的top值便于重置整个小票的高度
                                        Maxtop = (length - 1) * number;
                                    }
                                    else
                                    {
                                        number = 28;
                                        //实际网址打印
                                        length = msg.Length / number + 1;
                                        Maxtop = (length - 1) * number;
                                    }
                                    for (int i = 0; i < length; i++)
                                    {
                                        // The last chunk takes whatever remains; every other chunk
                                        // takes exactly number characters.
                                        if (i == length - 1)
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                if (supMidOfPrint)
                                                {
                                                    graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                                }
                                                else
                                                {
                                                    graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI)), (getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI)));
                                                }
                                            }
                                            else
                                            {
                                                if (supMidOfPrint)
                                                {
                                                    graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIX), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                                }
                                                else
                                                {
                                                    graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));
                                                }
                                            }
                                        }
                                        else
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                if (supMidOfPrint)
                                                {
                                                    graph.DrawString(msg.Substring(i * number, number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                                }
                                                else
                                                {
                                                    graph.DrawString(msg.Substring(i * number, number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI));
                                                }
                                            }

                                            else
                                            {
                                                if (supMidOfPrint)
                                                {
                                                    graph.DrawString(msg.Substring(i * number, number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                                }
                                                else
                                                {
                                                    graph.DrawString(msg.Substring(i * number, number), new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));
                                                }
                                            }
                                        }
                                    }
                                }
                                else
                                    if (CheckStringChineseReg(msg) && !msg.Contains("     ") && (left1 + (new Font(fontName, fontSize, fontStyle).Height * msg.Length) > width))
                                {
                                    // Chinese text without a five-space run is wrapped when its
                                    // estimated width, one font height per character from its
                                    // left, passes the page width. The line count is font height ×
                                    // length / (width - left) + 1: height 20, 30 characters, width
                                    // 464 and left 80 give 600 / 384 + 1 = 2 lines, and addTop
                                    // then grows by 20.
                                    if (supMidOfPrint)
                                    {

                                        int lines = 0;
                                        //重新计算换行后top
                                        lines = (new Font(fontName, fontSize, fontStyle).Height * msg.Length) / (width - left1) + 1;
                                        if (PRINT_DPI > 0)
                                        {
                                            // The box is two font heights narrower than the space
                                            // left of the page edge and lines font heights tall.
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI), width - left1 - (new Font(fontName, fontSize, fontStyle).Height*2), new Font(fontName, fontSize, fontStyle).Height * lines));
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY), width - left1 - (new Font(fontName, fontSize, fontStyle).Height*2), new Font(fontName, fontSize, fontStyle).Height * lines));
                                        }
                                        addTop += new Font(fontName, fontSize, fontStyle).Height * (lines - 1);
                                    }
                                    else
                                    {
                                        int lines = 0;
                                        // Without rectangle mode, the fragment's width key sets
                                        // the wrap width instead. A fragment reaching here needs a
                                        // non-zero width, because with width5 at 0 the integer
                                        // division throws.
                                        lines = (new Font(fontName, fontSize, fontStyle).Height * msg.Length) / width5 + 1;
                                        if (PRINT_DPI > 0)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI), width5 - (new Font(fontName, fontSize, fontStyle).Height * 2), new Font(fontName, fontSize, fontStyle).Height * lines));
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY), width5 - (new Font(fontName, fontSize, fontStyle).Height * 2), new Font(fontName, fontSize, fontStyle).Height * lines));
                                        }
                                        if (lines > 1)
                                        {
                                            // After a wrap, the remembered previous text is cut to
                                            // the characters that fit on the first visual line,
                                            // width5 / font height, so the next overlap test
                                            // measures only that line.
                                            txt2 = msg.Substring(0, width5 / new Font(fontName, fontSize, fontStyle).Height);
                                        }
                                        addTop += new Font(fontName, fontSize, fontStyle).Height * (lines - 1);
                                    }


                                }
                                else
                                    if (img64.Length > 0 && height5 > 0 && width5 > 0)
                                {
                                    // The image is decoded from its base64 text and scaled into
                                    // width5 by height5 pixels, and a fixed 50 units is added to
                                    // addTop whatever the image height. decodeBase64ToImage
                                    // returns null for bad data, and DrawImage then throws.
                                    Bitmap logo = decodeBase64ToImage(img64);
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawImage(logo, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop) / 100.0, PRINT_DPI), width5, height5));
                                        addTop += 50;
                                    }
                                    else
                                    {
                                        // The fallback branch moves the image 16 units left before
                                        // conversion.
                                        graph.DrawImage(logo, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1-16) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop) / 100.0, SYSTEM_DPIX), width5, height5));
                                        addTop += 50;
                                    }
                                }
                                else
                                {
                                    // Plain text adds Maxtop, so it sits below any URL chunked
                                    // earlier.
                                    if (PRINT_DPI > 0)
                                    {
                                        if (supMidOfPrint)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI));
                                        }

                                    }
                                    else
                                    {
                                        if (supMidOfPrint)
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY), width5, new Font(fontName, fontSize, fontStyle).Height), sf);
                                        }
                                        else
                                        {
                                            graph.DrawString(msg, new Font(fontName, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY));
                                        }

                                    }
                                }
                            }
                        }
                    }

                    // The line's barcode is drawn after all of its fragments are placed, so addTop
                    // already includes this line's gaps. Empty or undefined code text leaves
                    // needdraw set and draws nothing.
                    if (needdraw)
                    {
                        if (codeStr.Length > 0 && !codeStr.Equals("undefined"))
                        {
                            // ZXing renders the QR code at 1.5 cm in printer pixels (1.5 / 2.54 ×
                            // 203 = 119 at 203 dpi), or at 200 pixels in the fallback, and places
                            // it 25 units above the barcode fragment's top. The fallback draws it
                            // into a 2 cm square at system DPI, 181 pixels at 230 dpi.
                            ZXing.BarcodeWriter writer = new ZXing.BarcodeWriter();
                            writer.Format = ZXing.BarcodeFormat.QR_CODE;
                            int h = 0; int w = 0;
                            if (PRINT_DPI > 0)
                            {
                                h = getSizeByDpi(1.5, PRINT_DPI);
                                w = getSizeByDpi(1.5, PRINT_DPI);
                            }
                            else
                            {
                                h = 200;
                                w = 200;
                            }
                            writer.Options = new ZXing.Common.EncodingOptions
                            {
                                Height = h,
                                Width = w
                            };
                            var codeBitmap = writer.Write(codeStr);
                            needdraw = false;
                            if (PRINT_DPI > 0)
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI)));
                            }
                            else
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, SYSTEM_DPIY), getSizeByDpi(2, SYSTEM_DPIX), getSizeByDpi(2, SYSTEM_DPIY)));

                            }


                        }
                    }
                }
                else if (!item.Contains("{") && (item.Length > 0))
                {
                    //解析发票信息，不分页
                    if (PRINT_DPI != 0)
                    {
                        // A brace-less line is drawn one font line height plus 4 below the
                        // previously placed text at the same left, and txttop advances so
                        // consecutive lines stack. It uses the last fragment's fontsize and this
                        // line's fontName, which is still empty here because no fragment set it.
                        txttop = txttop + new Font(fontName, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        graph.DrawString(msg, new Font(fontName, fontsize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(txtleft) / 100.0, PRINT_DPI)), (getSizeByDpi((Math.Abs(txttop) + addTop) / 100.0, PRINT_DPI)));
                    }
                    else
                    {
                        txttop = txttop + new Font(fontName, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        // In the fallback the position is used as raw pixels: txtleft is divided
                        // by 100, and txttop plus addTop is not converted.
                        graph.DrawString(msg, new Font(fontName, fontsize, fontStyle), System.Drawing.Brushes.Black, ((Math.Abs(txtleft) / 100)), ((Math.Abs(txttop) + addTop)));
                    }
                }
            }
            #endregion
            //保存位图
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");

            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            System.Drawing.Imaging.EncoderParameter ep2 = new System.Drawing.Imaging.EncoderParameter(enc, (long)24);
            ep.Param[0] = ep2;
            // Clone with Format1bppIndexed produces the one-bit image that is saved, instead of
            // the ImageTransform pass used by getPrintImage and getPrintImageForWJPrinter. Both
            // the drawn image and the clone are disposed after saving.
            Bitmap monoImage = image.Clone(new Rectangle(0, 0, image.Width, image.Height), System.Drawing.Imaging.PixelFormat.Format1bppIndexed);
            monoImage.Save(TEMP_IMAGE_NAME, ici, ep);
            image.Dispose();
            monoImage.Dispose();
            graph.Dispose();
            return TEMP_IMAGE_NAME;

        }

        /// <summary>
        /// 电子秤小票打印机(FENTAREL)的小票图片：与getPrintImageForTLD的格式相同，每行若干
        /// {"fontSize":"n","top":t,"left":l,...}文本，商品行按index分隔，barcode打印为二维码
        /// </summary>
        public string getPrintImageForFENTAREL(String pageWidth, String message, bool supMidOfPrint, int fontAdd, double leftAddSpace, int rowSpaceAdd, FontStyle fontStyle)
        {
            // Unlike getPrintImageForTLD, every fragment starts from fresh state: size 10 +
            // fontAdd, the page width, FONT and a new StringFormat, so nothing carries over
            // between fragments. There is no special branch for 营业员 lines, URLs, wrapping, images,
            // undefined barcodes or isnewline; each barcode becomes a QR code drawn in place that
            // pushes later content down.
            int width = 0, height = 0, ph = -1;
            //目标图像宽度和高度计算
            if (PRINT_DPI > 0)
            {
                width = getSizeByDpi(double.Parse(pageWidth), PRINT_DPI);
            }
            else if (SYSTEM_DPIX > 0 || SYSTEM_DPIY > 0)
            {
                width = (int)(double.Parse(pageWidth) * 10 * 8);
            }
            // dpiX and dpiY take the printer DPI when it is known and the system DPI otherwise, so
            // each later conversion needs only one call.
            int dpiX = PRINT_DPI > 0 ? PRINT_DPI : SYSTEM_DPIX;
            int dpiY = PRINT_DPI > 0 ? PRINT_DPI : SYSTEM_DPIY;
            //获取需要的内容/开票商品行数/左侧空大小
            int[] re = getNeedInfo(message, fontAdd, rowSpaceAdd);
            ph = re[1] - 1;
            LEFT_SPACE = re[3] / 80.0;
            height = re[0] + 120;
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            graph.Clear(Color.White);
            bool isFirstIndex = true;
            int index = -1, pcount = 0, addTop = 0, Maxindex = 0;
            // fontsize starts at 10, so a brace-less line that comes before any fragment still
            // gets a usable size. txtleft and txttop hold pixel positions in this method.
            int txttop = 0, txtleft = 0, fontsize = 10;
            // fontName is reset to FONT for each fragment, so a brace-less line uses the font of
            // the last fragment processed.
            string fontName = FONT;
            foreach (var item in message.Split('\n'))
            {
                if (item.Contains("{") && item.Length > 0)
                {
                    // Each '{' part is one fragment; blank parts, including the usual empty part
                    // before the first '{', are skipped.
                    foreach (var ch in item.Split('{'))
                    {
                        if (ch.Trim() == "")
                        {
                            continue;
                        }
                        string item2 = ch.Trim();
                        string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                        // width5 defaults to the page width, so rectangle mode without a width key
                        // aligns text within the full page.
                        int fontSize = 10 + fontAdd, top1 = 0, left1 = 0, width5 = width;
                        string printtype = "";
                        StringFormat sf = new StringFormat();
                        fontName = FONT;
                        foreach (var li in ch.Split(','))
                        {
                            if (li.Contains("\"fontSize\":"))
                            {
                                fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                            }
                            else if (li.Contains("\"top\":"))
                            {
                                top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                if (PRINT_DPI > 0)
                                {
                                    top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                }
                            }
                            else if (li.Contains("\"left\":"))
                            {
                                left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                            }
                            else if (li.Contains("\"index\":"))
                            {
                                index = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)));
                                //商品之间的距离
                                if (isFirstIndex && index > -1 && pcount == index)
                                {
                                    Maxindex = Maxindex < top1 ? top1 : Maxindex;
                                }
                                // There is no 9999 comparison here. The gap is Maxindex - top +
                                // rowSpaceAdd during the first pass, and the line height of FONT
                                // at this size and style plus rowSpaceAdd after it.
                                if (index > 0 && pcount != index && Maxindex > 0)
                                {
                                    PRODUCT_SPACE = isFirstIndex ? Maxindex - top1 + rowSpaceAdd : new Font(FONT, fontSize, fontStyle).Height + rowSpaceAdd;
                                    addTop += PRODUCT_SPACE;
                                }
                                if (index == ph && index > -1)
                                {
                                    isFirstIndex = false;
                                }
                                pcount = index;
                            }
                            else if (li.Contains("\"width\":"))
                            {
                                width5 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 80);
                            }
                            else if (li.Contains("\"fontName\":"))
                            {
                                fontName = li.Substring(li.IndexOf(":") + 1);
                                fontName = fontName.Substring(1, fontName.Length - 2);
                            }
                            else if (li.Contains("\"HorAlignment\":"))
                            {
                                string alaiment = li.Substring(li.IndexOf(":") + 1);
                                alaiment = alaiment.Substring(1, alaiment.Length - 2);
                                // Center and Right map to Center and Far, and anything else,
                                // including a value left unstripped because the key was last
                                // before '}', maps to Near.
                                sf.Alignment = alaiment.Equals("Center") ? StringAlignment.Center : alaiment.Equals("Right") ? StringAlignment.Far : StringAlignment.Near;
                            }
                            else if (li.Contains("\"printtype\":"))
                            {
                                printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                            }
                        }
                        // x and y are converted once per fragment, with y including addTop, and
                        // are used for either the QR code or the text.
                        int x = getSizeByDpi(Math.Abs(left1) / 100.0, dpiX);
                        int y = getSizeByDpi((Math.Abs(top1) + addTop) / 100.0, dpiY);
                        if (printtype.Equals("barcode"))
                        {
                            //二维码
                            string codeStr = msg.Contains("$") ? msg.Substring(msg.IndexOf("$") + 1) : msg;
                            // The QR content is the text after the first '$', or the whole text;
                            // empty or undefined content draws nothing and adds no space.
                            if (codeStr.Length > 0 && !codeStr.Equals("undefined"))
                            {
                                // The square is 1.5 cm at printer DPI or 200 pixels otherwise.
                                // addTop grows by size × 100 / dpiY, for example 119 × 100 / 203 =
                                // 58 at 203 dpi.
                                int size = PRINT_DPI > 0 ? getSizeByDpi(1.5, PRINT_DPI) : 200;
                                Bitmap codeBitmap = CreateQRCode.code(codeStr, 4, 4, 0, 0, false);
                                graph.DrawImage(codeBitmap, new Rectangle(x, y, size, size));
                                // The QR bitmap is disposed right after drawing, as is each Font
                                // below.
                                codeBitmap.Dispose();
                                addTop += size * 100 / dpiY;
                            }
                            // continue skips text drawing, so txtleft, txttop and fontsize keep
                            // the values of the last text fragment.
                            continue;
                        }
                        if (fontName == "")
                        {
                            fontName = FONT;
                        }
                        Font font = new Font(fontName, fontSize, fontStyle);
                        // Rectangle mode draws into a box width5 wide and one line tall with this
                        // fragment's own alignment; otherwise the text starts at the point.
                        if (supMidOfPrint)
                        {
                            graph.DrawString(msg, font, Brushes.Black, new Rectangle(x, y, width5, font.Height), sf);
                        }
                        else
                        {
                            graph.DrawString(msg, font, Brushes.Black, x, y);
                        }
                        font.Dispose();
                        txtleft = x;
                        txttop = y;
                        fontsize = fontSize;
                    }
                }
                else if (item.Trim().Length > 0)
                {
                    //没有格式的行接在上一行下面
                    Font font = new Font(fontName, fontsize, fontStyle);
                    // Lines without braces are stacked one font line height plus 4 pixels under
                    // the last text. That position is already in pixels, so no conversion is
                    // applied.
                    txttop += font.Height + 4;
                    graph.DrawString(item.Trim(), font, Brushes.Black, txtleft, txttop);
                    font.Dispose();
                }
            }
            //保存位图
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");
            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            ep.Param[0] = new System.Drawing.Imaging.EncoderParameter(enc, (long)24);
            // The one-bit clone is what gets saved; the drawn image gets no other thresholding.
            Bitmap monoImage = image.Clone(new Rectangle(0, 0, image.Width, image.Height), System.Drawing.Imaging.PixelFormat.Format1bppIndexed);
            monoImage.Save(TEMP_IMAGE_NAME, ici, ep);
            image.Dispose();
            monoImage.Dispose();
            graph.Dispose();
            return TEMP_IMAGE_NAME;
        }

        /// <summary>
        /// Follows getPrintImageForTLD's flow with bare substring key tests such as top and left,
        /// FONT for all text, no alignment options, http: as the only URL marker and no image
        /// support. It thresholds the drawing through ImageTransform, saves it, copies it to a
        /// randomly named file and returns that copy's name.
        /// </summary>
        public string getPrintImageForWJPrinter(String pageWidth, String message, int fontAdd, double leftAddSpace, int rowSpaceAdd, FontStyle fontStyle)
        {
            int width = 0, height = 0, ph = -1;
            bool codeStrIsUndefined = false;
            //目标图像宽度和高度计算
            if (PRINT_DPI > 0)
            {
                // PRINT_DPI is static and is lowered by 10 on every call, and the change persists:
                // two calls on a 203 dpi printer leave 183 for every later render on any instance,
                // until a constructor reads the printer again.
                PRINT_DPI = PRINT_DPI - 10;
                width = getSizeByDpi(double.Parse(pageWidth), PRINT_DPI);
            }
            else if (SYSTEM_DPIX > 0 || SYSTEM_DPIY > 0)
            {
                width = (int)(double.Parse(pageWidth) * 10 * 8);
            }
            //获取需要的内容/开票商品行数/左侧空大小
            int[] re = getNeedInfo(message, fontAdd, rowSpaceAdd);
            ph = re[1] - 1;
            LEFT_SPACE = re[3] / 80.0;
            // Only 100 extra pixels are added to the pre-scanned height here, compared with 120 in
            // getPrintImageForTLD.
            height = re[0] + 100;
            bool isFirstIndex = true;
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            //设置背景颜色
            graph.Clear(Color.White);
            //解析每行数据
            string codeStr = "";
            int top = 0;
            int left = 0;
            //发票查验二维码的开始Index
            int billTop = 0;
            int urlTop = -1;
            //记录产品栏的index值
            int index = -1;
            int pcount = 0;
            int addTop = 0;
            int Maxindex = 0;
            int Maxtop = 0;
            int txttop = 0, txtleft = 0, fontsize = 0;
            bool needdraw = false;

            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                int fontSize = 0;
                int top1 = 0;
                //保证开票信息的新一行的left值是统一的
                int left1 = 0;
                string message1 = item.Trim();
                string printtype = "";
                string newline = "";
                //营业员一行设置不同的左间距值
                if (item.Contains("营业员") || item.Contains("}余额"))
                {
                    // As in getPrintImageForTLD, these lines draw at most their first two
                    // attribute blocks, here always in FONT at point positions.
                    if (item.Contains("{") && item.Length > 0)
                    {
                        string[] s = item.Split('{');
                        if (s.Length >= 3)
                        {
                            int top3 = -9999, left3 = -9999, fs = 0;
                            string txt = "";
                            for (int i = 0; i < 3; i++)
                            {
                                var ch = s[i];
                                if (ch.Trim() != "" && ch.Length > 0)
                                {
                                    string item2 = ch.Trim();
                                    string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                                    foreach (var li in ch.Split(','))
                                    {
                                        // Bare substring tests run in this order and the first
                                        // match wins, so any piece containing fontSize is read as
                                        // fontSize before top or left are considered.
                                        if (li.Contains("fontSize"))
                                        {
                                            fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                        }
                                        else if (li.Contains("top"))
                                        {
                                            top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                            if (PRINT_DPI > 0)
                                            {
                                                top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                            }
                                        }
                                        else if (li.Contains("left"))
                                        {
                                            left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                        }
                                    }
                                    //解决中文字符串换行问题
                                    if (CheckStringChineseReg(msg) | (CheckStringChineseReg(txt)))
                                    {
                                        // Overlap tests measure FONT at the previous fragment's
                                        // size, not the fragment's own font.
                                        if ((top1 == top3) && (left1 - left3 < new Font(FONT, fs, fontStyle).Height * (txt.Length + 1)))
                                        {
                                            left1 += new Font(FONT, fs, fontStyle).Height * (txt.Length + 1) - (left1 - left3);
                                        }
                                    }
                                    else
                                    {
                                        if ((top1 == top3) && (left1 - left3 < new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1)))
                                        {
                                            left1 += new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1) - (left1 - left3);
                                        }
                                    }
                                    top3 = top1;
                                    left3 = left1;
                                    txt = msg;
                                    fs = fontSize;
                                    txtleft = left1;
                                    txttop = top1;
                                    fontsize = fontSize;
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, SYSTEM_DPIY));
                                    }
                                }
                            }
                        }
                    }

                }

                else
                    if (item.Contains("{") && item.Length > 0)
                {
                    int top3 = -9999, left3 = -9999;
                    string txt = "";
                    int fs = 0;
                    foreach (var ch in item.Split('{'))
                    {

                        if (ch.Trim() != "" && ch.Length > 0)
                        {

                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                if (li.Contains("fontSize"))
                                {
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                }

                                else if (li.Contains("top"))
                                {
                                    // Same top handling as getPrintImageForTLD. The 开票网址 label and
                                    // http: URLs record their tops for the choice between 20- and
                                    // 28-character chunks.
                                    top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                    if (PRINT_DPI > 0)
                                    {
                                        top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                    }
                                    //记录发票查验网址的位置
                                    if (msg.Equals("开票网址"))
                                    {
                                        billTop = top1;
                                    }
                                    // Only http: marks a URL here, so text containing only https:
                                    // is drawn by the other branches.
                                    if (msg.Contains("http:") && !msg.Contains("$"))
                                    {
                                        urlTop = top1;
                                    }
                                }
                                else if (li.Contains("left"))
                                {
                                    left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                }
                                else if (li.Contains("index"))
                                {
                                    // Product gaps follow getPrintImageForTLD's two-phase rule,
                                    // using FONT at this fragment's size and style after the first
                                    // pass.
                                    index = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))));
                                    //实现多行打印区分开，目前流行产品适配是最多三行文字，超行话需要计算换行后高度
                                    if (isFirstIndex && index > -1 && pcount == index)
                                    {
                                        Maxindex = Maxindex < top1 ? top1 : Maxindex;
                                    }
                                    if (isFirstIndex)
                                    {
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            //计算产品之间的距离
                                            PRODUCT_SPACE = Maxindex - top1 + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    else
                                    {
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            PRODUCT_SPACE = new Font(FONT, fontSize, fontStyle).Height + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    if (index == ph && index > -1)
                                    {
                                        isFirstIndex = false;
                                    }
                                    pcount = index;
                                }
                                else if (li.Contains("isnewline"))
                                {
                                    newline = li.Substring(li.IndexOf(":") + 1);
                                    if (newline.Equals("true"))
                                    {
                                        top1 = top;
                                        addTop += new Font(FONT, fontSize, fontStyle).Height;
                                    }
                                    else
                                    {
                                        top = top1;
                                    }
                                }
                                else if (li.Contains("printtype"))
                                {
                                    printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        if (codeStr.Equals("undefined"))
                                        {
                                            codeStrIsUndefined = true;
                                        }
                                        top = top1;
                                        left = left1;
                                        needdraw = true;
                                    }
                                }
                            }
                            //解决中文字符串换行问题
                            if (CheckStringChineseReg(msg) | CheckStringChineseReg(txt))
                            {
                                // With Chinese text the test uses height × previous length + 8,
                                // but the push uses height × (length + 1) + 5. With height 20, a
                                // 3-character previous text at 100 and a new left of 130, the gap
                                // of 30 < 68 gives 130 + 80 - 30 + 5 = 185.
                                if ((top1 == top3) && System.Math.Abs(left1 - left3) < new Font(FONT, fs, fontStyle).Height * txt.Length + 8)
                                {
                                    left1 += (new Font(FONT, fs, fontStyle).Height * (txt.Length + 1)) - (left1 - left3) + 5;
                                }
                            }
                            else
                            {
                                if ((top1 == top3) && System.Math.Abs(left1 - left3) < new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1))
                                {
                                    left1 += (new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1)) - (left1 - left3);
                                }
                            }
                            top3 = top1;
                            left3 = left1;
                            txt = msg;
                            fs = fontSize;
                            txtleft = left1;
                            txttop = top1;
                            fontsize = fontSize;

                            if (!printtype.Equals("barcode"))
                            {
                                //去掉虚线
                                if (msg.Contains("----------"))
                                {
                                    msg = "-------------------------------------------------------------";
                                }
                                // As in getPrintImageForTLD, an undefined barcode sends all later
                                // text through this branch, 150 units higher.
                                if (codeStrIsUndefined)
                                {
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, SYSTEM_DPIY));
                                    }

                                }
                                else if (msg.Contains("http:"))
                                {
                                    //发票查验网址和实际网址分开打印
                                    int length = 0, number = 0;
                                    // URL chunks of 20 or 28 characters follow the same rule as in
                                    // getPrintImageForTLD, including the Maxtop update.
                                    if (billTop == urlTop)
                                    {
                                        //发票查验网址打印
                                        number = 20;
                                        length = msg.Length / number + 1;
                                        //记录网址的top值便于重置整个小票的高度
                                        Maxtop = (length - 1) * number;
                                    }
                                    else
                                    {
                                        number = 28;
                                        //实际网址打印
                                        length = msg.Length / number + 1;
                                        Maxtop = (length - 1) * number;
                                    }
                                    for (int i = 0; i < length; i++)
                                    {
                                        if (i == length - 1)
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI));

                                            }
                                            else
                                            {
                                                graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));

                                            }
                                        }
                                        else
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                graph.DrawString(msg.Substring(i * number, number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI));
                                            }

                                            else
                                            {
                                                graph.DrawString(msg.Substring(i * number, number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));
                                            }
                                        }
                                    }
                                }
                                else if (CheckStringChineseReg(msg) && !msg.Contains("     ") && (left1 + (new Font(FONT, fontSize, fontStyle).Height * msg.Length) > width))
                                {
                                    int lines = 0;
                                    //重新计算换行后top
                                    lines = (new Font(FONT, fontSize, fontStyle).Height * msg.Length / (width - left1) + 1);
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI), width - left1 - new Font(FONT, fontSize, fontStyle).Height, new Font(FONT, fontSize, fontStyle).Height * lines));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY), width - left1 - new Font(FONT, fontSize, fontStyle).Height, new Font(FONT, fontSize, fontStyle).Height * lines));
                                    }
                                    addTop += new Font(FONT, fontSize, fontStyle).Height * (lines - 1);
                                }
                                else
                                {
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY));
                                    }
                                }
                            }
                        }
                    }
                    // The QR code uses the same ZXing sizes and the same 25-unit lift as in
                    // getPrintImageForTLD.
                    if (needdraw)
                    {
                        if (codeStr.Length > 0 && !codeStr.Equals("undefined"))
                        {
                            ZXing.BarcodeWriter writer = new ZXing.BarcodeWriter();
                            writer.Format = ZXing.BarcodeFormat.QR_CODE;
                            int h = 0; int w = 0;
                            if (PRINT_DPI > 0)
                            {
                                h = getSizeByDpi(1.5, PRINT_DPI);
                                w = getSizeByDpi(1.5, PRINT_DPI);
                            }
                            else
                            {
                                h = 200;
                                w = 200;
                            }
                            writer.Options = new ZXing.Common.EncodingOptions
                            {
                                Height = h,
                                Width = w
                            };
                            var codeBitmap = writer.Write(codeStr);
                            needdraw = false;
                            if (PRINT_DPI > 0)
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI)));
                            }
                            else
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, SYSTEM_DPIY), getSizeByDpi(2, SYSTEM_DPIX), getSizeByDpi(2, SYSTEM_DPIY)));

                            }

                        }

                    }



                }
                else if (!item.Contains("{") && (item.Length > 0))
                {
                    //解析发票信息，不分页
                    if (PRINT_DPI > 0)
                    {
                        // Brace-less lines stack one FONT line height plus 4 below the last
                        // fragment. With PRINT_DPI at 0 the position is drawn as raw pixels, and
                        // txtleft is not divided by 100 here.
                        txttop = txttop + new Font(FONT, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        graph.DrawString(msg, new Font(FONT, fontsize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(txtleft) / 100.0, PRINT_DPI)), (getSizeByDpi((Math.Abs(txttop) + addTop) / 100.0, PRINT_DPI)));
                    }
                    else
                    {
                        txttop = txttop + new Font(FONT, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        graph.DrawString(msg, new Font(FONT, fontsize, fontStyle), System.Drawing.Brushes.Black, Math.Abs(txtleft), ((Math.Abs(txttop) + addTop)));
                    }
                }

            }
            //灰度
            image = ImageTransform.OtsuThreshold(ImageTransform.RgbToGrayScale(image));
            //保存位图
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");

            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            System.Drawing.Imaging.EncoderParameter ep2 = new System.Drawing.Imaging.EncoderParameter(enc, (long)24);
            ep.Param[0] = ep2;
            image.Save(TEMP_IMAGE_NAME, ici, ep);
            //当网络设备读文件时文件被占用容易出问题，加入动态文件名测试
            String source = TEMP_IMAGE_NAME;
            String dest = "";
            // The copy goes to printImage followed by a random non-negative int and .bmp in the
            // current directory, overwriting any file with that name. Its name is returned even
            // when the source file does not exist and nothing is copied.
            dest = "printImage" + (new Random()).Next().ToString() + ".bmp";
            if (System.IO.File.Exists(source))
            {
                System.IO.File.Copy(source, dest, true);
            }
            graph.Dispose();
            image.Dispose();
            return dest;

        }
        /// <summary>
        /// 小票图片转Bitmap，后更具数据流转换
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public System.Drawing.Bitmap decodeBase64ToImage(string data)
        {
            // Everything up to and including the first comma is dropped, so a data-URI header
            // ending in a comma is removed, and text without a comma is decoded whole. A null
            // argument throws before the try block, while invalid base64 or unreadable image bytes
            // make the method return null.
            data = data.Substring(data.IndexOf(",") + 1);
            Bitmap bmp = null;
            MemoryStream ms = null;
            try
            {
                byte[] bytes = Convert.FromBase64String(data);
                // The MemoryStream is left open because a GDI+ Bitmap built from a stream needs
                // that stream for the bitmap's whole lifetime.
                ms = new MemoryStream(bytes);
                bmp = new System.Drawing.Bitmap(ms);
                return bmp;
            }
            catch (Exception ex)
            {
                string message = ex.Message;
                return null;
            }
        }

        /// <summary>
        /// Combines getPrintImageForWJPrinter's bare key tests with getPrintImageForTLD's width,
        /// height and Image handling. When PRINT_DPI is above 0, a page wider than 5.5 cm gets a
        /// fixed image width of 290 pixels, and every left on such a page is scaled by 290 /
        /// pageWidth5. All text uses FONT, only http: counts as a URL, and the drawn image is saved
        /// without a grayscale or one-bit step.
        /// </summary>
        public string getPrintImageForTLDAPS(String pageWidth, String message, int fontAdd, double leftAddSpace, int rowSpaceAdd, FontStyle fontStyle)
        {
            int width = 0, height = 0, ph = -1;
            bool codeStrIsUndefined = false;
            // pageWidth5 starts at 1, so the left scaling never divides by zero. It becomes page
            // width × 100 only when PRINT_DPI is above 0, for example 800 for an 8 cm page.
            int pageWidth5 = 1;
            //目标图像宽度和高度计算
            if (PRINT_DPI > 0)
            {
                pageWidth5 = (int)(double.Parse(pageWidth) * 100);
                width = getSizeByDpi(double.Parse(pageWidth), PRINT_DPI);
                if (double.Parse(pageWidth) > 5.5)
                {
                    width = 290;///最大纸宽
                }
            }
            else if (SYSTEM_DPIX > 0 || SYSTEM_DPIY > 0)
            {
                width = (int)(double.Parse(pageWidth) * 10 * 8);
            }
            //获取需要的内容/开票商品行数/左侧空大小
            int[] re = getNeedInfo(message, fontAdd, rowSpaceAdd);
            ph = re[1] - 1;
            LEFT_SPACE = re[3] / 80.0;
            height = re[0] + 120;
            bool isFirstIndex = true;
            Bitmap image = new Bitmap(width, height);
            Graphics graph = Graphics.FromImage(image);
            //设置背景颜色
            graph.Clear(Color.White);
            //解析每行数据
            string codeStr = "";
            int top = 0;
            int left = 0;
            //发票查验二维码的开始Index
            int billTop = 0;
            int urlTop = -1;
            //记录产品栏的index值
            int index = -1;
            int pcount = 0;
            int addTop = 0;
            int Maxindex = 0;
            int Maxtop = 0;
            int txttop = 0, txtleft = 0, fontsize = 0;
            bool needdraw = false;

            String[] parms = message.Split('\n');
            foreach (var item in parms)
            {
                int fontSize = 0;
                int top1 = 0;
                //保证开票信息的新一行的left值是统一的
                int left1 = 0;
                string message1 = item.Trim();
                string printtype = "";
                string newline = "";
                string img64 = "";
                int width5 = 0;
                int height5 = 0;
                //营业员一行设置不同的左间距值
                if (item.Contains("营业员") || item.Contains("}余额"))
                {
                    if (item.Contains("{") && item.Length > 0)
                    {
                        string[] s = item.Split('{');
                        if (s.Length >= 3)
                        {
                            int top3 = -9999, left3 = -9999, fs = 0;
                            string txt = "";
                            for (int i = 0; i < 3; i++)
                            {
                                var ch = s[i];
                                if (ch.Trim() != "" && ch.Length > 0)
                                {
                                    string item2 = ch.Trim();
                                    string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                                    foreach (var li in ch.Split(','))
                                    {
                                        if (li.Contains("fontSize"))
                                        {
                                            fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                        }
                                        else if (li.Contains("top"))
                                        {
                                            top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                            if (PRINT_DPI > 0)
                                            {
                                                top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                            }
                                        }
                                        else if (li.Contains("left"))
                                        {
                                            left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                            if (double.Parse(pageWidth) > 5.5)
                                            {
                                                // For an 8 cm page, a left of 400 becomes 400 × 290
                                                // / 800 = 145, which puts it at the same fraction of
                                                // the 290-pixel width.
                                                left1 = left1 * 290 / pageWidth5;
                                            }
                                        }
                                    }
                                    //解决中文字符串换行问题
                                    if (CheckStringChineseReg(msg) | (CheckStringChineseReg(txt)))
                                    {
                                        if ((top1 == top3) && (left1 - left3 < new Font(FONT, fs, fontStyle).Height * (txt.Length + 1)))
                                        {
                                            left1 += new Font(FONT, fs, fontStyle).Height * (txt.Length + 1) - (left1 - left3);
                                        }
                                    }
                                    else
                                    {
                                        if ((top1 == top3) && (left1 - left3 < new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1)))
                                        {
                                            left1 += new Font(FONT, fs, fontStyle).Height * ((txt.Length / 2) + 1) - (left1 - left3);
                                        }
                                    }
                                    top3 = top1;
                                    left3 = left1;
                                    txt = msg;
                                    fs = fontSize;
                                    txttop = top1;
                                    txtleft =  left1;
                                    fontsize = fontSize;
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi(Math.Abs(top1 + addTop) / 100.0, SYSTEM_DPIY));
                                    }
                                }
                            }
                        }
                    }
                }

                else
                    if (item.Contains("{") && item.Length > 0)
                {
                    // Here the bare key tests of getPrintImageForWJPrinter are used together with
                    // the width, height and Image keys handled as in getPrintImageForTLD.
                    int left3 = -9999, top4 = -9999;
                    string txt2 = "";
                    int fs = 0;
                    foreach (var ch in item.Split('{'))
                    {

                        if (ch.Trim() != "" && ch.Length > 0)
                        {

                            string item2 = ch.Trim();
                            string msg = item2.Substring(item2.IndexOf("}") + 1).Trim();
                            foreach (var li in ch.Split(','))
                            {
                                if (li.Contains("fontSize"))
                                {
                                    fontSize = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 2, li.Length - 1 - (li.IndexOf(":") + 2)))) + fontAdd;
                                }

                                else if (li.Contains("top"))
                                {
                                    top1 = Convert.ToInt32(double.Parse(li.Substring(li.IndexOf(":") + 1)) * 60);
                                    if (PRINT_DPI > 0)
                                    {
                                        top1 = getSizeByDpi(top1 / 100.0, PRINT_DPI);
                                    }
                                    //记录发票查验网址的位置
                                    if (msg.Equals("开票网址"))
                                    {
                                        billTop = top1;
                                    }
                                    if (msg.Contains("http:") && !msg.Contains("$"))
                                    {
                                        urlTop = top1;
                                    }
                                }
                                else if (li.Contains("left"))
                                {
                                    left1 = Convert.ToInt32((double.Parse(li.Substring(li.IndexOf(":") + 1)) + LEFT_SPACE + leftAddSpace) * 80);
                                    if (double.Parse(pageWidth)>5.5)
                                    {
                                        left1 = left1 * 290 / pageWidth5;
                                    }
                                }
                                else if (li.Contains("index"))
                                {
                                    index = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))));
                                    //实现多行打印区分开，目前流行产品适配是最多三行文字，超行话需要计算换行后高度
                                    if (isFirstIndex && index > -1 && pcount == index)
                                    {
                                        Maxindex = Maxindex < top1 ? top1 : Maxindex;
                                    }
                                    if (isFirstIndex)
                                    {
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            //计算产品之间的距离
                                            PRODUCT_SPACE = Maxindex - top1 + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    else
                                    {
                                        if (index > 0 && pcount != index && Maxindex > 0 && Maxindex != 9999)
                                        {
                                            PRODUCT_SPACE = new Font(FONT, fontSize, fontStyle).Height + rowSpaceAdd;
                                            addTop += PRODUCT_SPACE;
                                        }
                                    }
                                    if (index == ph && index > -1)
                                    {
                                        isFirstIndex = false;
                                    }
                                    pcount = index;
                                }
                                else if (li.Contains("isnewline"))
                                {
                                    newline = li.Substring(li.IndexOf(":") + 1);
                                    if (newline.Equals("true"))
                                    {
                                        top1 = top;
                                        addTop += new Font(FONT, fontSize, fontStyle).Height;
                                    }
                                    else
                                    {
                                        top = top1;
                                    }
                                }
                                else if (li.Contains("width"))
                                {
                                    // width and height are bare substring keys here, tested only
                                    // after fontSize, top, left, index and isnewline have failed
                                    // to match.
                                    width5 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 80);
                                }
                                else if (li.Contains("height"))
                                {
                                    height5 = Convert.ToInt32(double.Parse((li.Substring(li.IndexOf(":") + 1))) * 80);
                                }
                                else if (li.Contains("printtype"))
                                {
                                    printtype = li.Substring(li.IndexOf(":") + 2, li.IndexOf("}") - 1 - li.IndexOf(":") - 2);
                                    if (printtype.Equals("barcode"))
                                    {
                                        codeStr = msg.Substring(msg.IndexOf("$") + 1);
                                        if (codeStr.Equals("undefined"))
                                        {
                                            codeStrIsUndefined = true;
                                        }
                                        top = top1;
                                        left = left1;
                                        needdraw = true;
                                    }
                                    else if (printtype.Equals("Image"))
                                    {
                                        img64 = msg.Trim();
                                        if (top4>0)
                                        {
                                            top1 = top4 + 10;
                                        }
                                    }
                                }
                            }
                            //解决中文字符串换行问题
                            if (CheckStringChineseReg(txt2))
                            {
                                // Only the previous text decides whether the Chinese rule applies.
                                // The required gap is height × getRealStrLength + 8, and the push
                                // adds 5, as in getPrintImageForTLD.
                                if ((top1 == top4) && System.Math.Abs(left1 - left3) < new Font(FONT, fs, fontStyle).Height * getRealStrLength(txt2) + 8)
                                {
                                    left1 += (new Font(FONT, fs, fontStyle).Height * getRealStrLength(txt2)) - (left1 - left3) + 5;
                                }
                            }
                            else
                            {
                                if ((top1 == top4) && System.Math.Abs(left1 - left3) < new Font(FONT, fs, fontStyle).Height * ((txt2.Length / 2) + 1))
                                {
                                    // Without Chinese text the test uses length / 2 + 1, but the
                                    // push uses length / 2 + 2 and adds 10. With height 20, 5
                                    // previous characters at 100 and a new left of 130, the gap of
                                    // 30 < 60 gives 130 + 80 - 30 + 10 = 190.
                                    left1 += (new Font(FONT, fs, fontStyle).Height * ((txt2.Length / 2) + 2)) - (left1 - left3)+10;
                                }
                            }
                            top4 = top1;
                            left3 = left1;
                            txt2 = msg;
                            fs = fontSize;
                            txttop = top1;
                            txtleft = left1;
                            fontsize = fontSize;
                            
                            if (!printtype.Equals("barcode"))
                            {
                                //去掉虚线
                                if (msg.Contains("----------"))
                                {
                                    msg = "-------------------------------------------------------------";
                                }
                                if (codeStrIsUndefined)
                                {
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop+Maxtop - 150) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop - 150) / 100.0, SYSTEM_DPIY));
                                    }

                                }
                                else if (msg.Contains("http:"))
                                {
                                    //发票查验网址和实际网址分开打印
                                    int length = 0, number = 0;
                                    if (billTop == urlTop)
                                    {
                                        //发票查验网址打印
                                        number = 20;
                                        length = msg.Length / number + 1;
                                        //记录网址的top值便于重置整个小票的高度
                                        Maxtop = (length - 1) * number;
                                    }
                                    else
                                    {
                                        number = 28;
                                        //实际网址打印
                                        length = msg.Length / number + 1;
                                        Maxtop = (length - 1) * number;
                                    }
                                    for (int i = 0; i < length; i++)
                                    {
                                        if (i == length - 1)
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI));

                                            }
                                            else
                                            {
                                                graph.DrawString(msg.Substring(i * number, msg.Length - i * number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));

                                            }
                                        }
                                        else
                                        {
                                            if (PRINT_DPI > 0)
                                            {
                                                graph.DrawString(msg.Substring(i * number, number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, PRINT_DPI));
                                            }

                                            else
                                            {
                                                graph.DrawString(msg.Substring(i * number, number), new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + (i * number)) / 100.0, SYSTEM_DPIY));
                                            }
                                        }
                                    }
                                }
                                else if(CheckStringChineseReg(msg)&& !msg.Contains("     ") && (left1 + (new Font(FONT, fontSize, fontStyle).Height * msg.Length) > width))
                                {
                                    int lines = 0;
                                    //重新计算换行后top
                                    lines = (new Font(FONT, fontSize, fontStyle).Height * msg.Length) / (width - left1) + 1;
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI), width - left1-(new Font(FONT, fontSize, fontStyle).Height*2), new Font(FONT, fontSize, fontStyle).Height * lines));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY), width - left1 - (new Font(FONT, fontSize, fontStyle).Height*2), new Font(FONT, fontSize, fontStyle).Height * lines));
                                    }
                                    addTop += new Font(FONT, fontSize, fontStyle).Height * (lines - 1);
                                } else if (img64.Length>0 && height5>0 && width5>0)
                                {
                                  // Image fragments are decoded and drawn as in
                                  // getPrintImageForTLD, adding a fixed 50 to addTop.
                                  Bitmap logo= decodeBase64ToImage(img64);
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawImage(logo, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop) / 100.0, PRINT_DPI), width5, height5));
                                        addTop += 50;
                                    }
                                    else
                                    {
                                        graph.DrawImage(logo, new System.Drawing.Rectangle(getSizeByDpi(Math.Abs(left1 - 16) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop) / 100.0, SYSTEM_DPIX), width5, height5));
                                        addTop += 50;
                                    }
                                }
                                else
                                {
                                    if (PRINT_DPI > 0)
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, PRINT_DPI));
                                    }
                                    else
                                    {
                                        graph.DrawString(msg, new Font(FONT, fontSize, fontStyle), System.Drawing.Brushes.Black, getSizeByDpi(Math.Abs(left1) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top1) + addTop + Maxtop) / 100.0, SYSTEM_DPIY));
                                    }
                                }
                            }
                        }
                    }
                    if (needdraw)
                    {
                        if (codeStr.Length > 0 && !codeStr.Equals("undefined"))
                        {
                            ZXing.BarcodeWriter writer = new ZXing.BarcodeWriter();
                            writer.Format = ZXing.BarcodeFormat.QR_CODE;
                            int h = 0; int w = 0;
                            if (PRINT_DPI > 0)
                            {
                                h = getSizeByDpi(1.5, PRINT_DPI);
                                w = getSizeByDpi(1.5, PRINT_DPI);
                            }
                            else
                            {
                                h = 200;
                                w = 200;
                            }
                            writer.Options = new ZXing.Common.EncodingOptions
                            {
                                Height = h,
                                Width = w
                            };
                            var codeBitmap = writer.Write(codeStr);
                            needdraw = false;
                            if (PRINT_DPI > 0)
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, PRINT_DPI), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI), getSizeByDpi(1.5, PRINT_DPI)));
                            }
                            else
                            {
                                graph.DrawImage(codeBitmap, new Rectangle(getSizeByDpi(Math.Abs(left) / 100.0, SYSTEM_DPIX), getSizeByDpi((Math.Abs(top) + addTop - 25) / 100.0, SYSTEM_DPIY), getSizeByDpi(2, SYSTEM_DPIX), getSizeByDpi(2, SYSTEM_DPIY)));

                            }
                        }

                    }



                }
                else if (!item.Contains("{") && (item.Length > 0))
                {
                    //解析发票信息，不分页
                    if (PRINT_DPI != 0)
                    {
                        // Brace-less lines stack as in getPrintImageForTLD, with FONT as the
                        // family.
                        txttop = txttop + new Font(FONT, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        graph.DrawString(msg, new Font(FONT, fontsize, fontStyle), System.Drawing.Brushes.Black, (getSizeByDpi(Math.Abs(txtleft) / 100.0, PRINT_DPI)), (getSizeByDpi((Math.Abs(txttop) + addTop) / 100.0, PRINT_DPI)));
                    }
                    else
                    {
                        txttop = txttop + new Font(FONT, fontsize, fontStyle).Height + 4;
                        string msg = item.Trim();
                        graph.DrawString(msg, new Font(FONT, fontsize, fontStyle), System.Drawing.Brushes.Black, ((Math.Abs(txtleft) / 100)), ((Math.Abs(txttop) + addTop)));
                    }
                }
            }

            //保存位图
            System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Quality;
            ImageCodecInfo ici = GetEncoderInfo("image/bmp");

            System.Drawing.Imaging.EncoderParameters ep = new System.Drawing.Imaging.EncoderParameters(1);
            System.Drawing.Imaging.EncoderParameter ep2 = new System.Drawing.Imaging.EncoderParameter(enc, (long)24);
            ep.Param[0] = ep2;
            // The drawn image is saved directly with Quality 24 to TEMP_IMAGE_NAME, with no
            // grayscale or one-bit step.
            image.Save(TEMP_IMAGE_NAME, ici, ep);          
            graph.Dispose();
            image.Dispose();
            return TEMP_IMAGE_NAME;

        }
    }
}
