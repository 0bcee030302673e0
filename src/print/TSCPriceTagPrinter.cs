/*
 * Drives a label printer through the native TSCLIB functions declared here. Each label follows the
 * same order: open, setup, clear buffer, draw text, barcode and QR code, print one label, close.
 * PrintImage reads its layout from a marked-up message: GetFlotQuantity scans it for a quantity
 * cell that sets how many labels to print, then each pass parses the message again and draws every
 * cell at its own position. Print uses a fixed layout instead, placing up to eight '@'-separated
 * segments at hard-coded coordinates. Both return true whenever no exception is thrown.
 */
using System;
using System.Linq;
using System.IO.Ports;
using System.Runtime.InteropServices;
using Print;

namespace print
{
    public class TSCPriceTagPrinter
    {
        //Printer Setup
        [DllImport("TSCLIB.dll", EntryPoint = "about")]
        public extern static int about();

        /// <summary>
        /// Both print methods call openport before any drawing call and closeport after printlabel,
        /// so every drawing import below runs inside that pair.
        /// </summary>
        [DllImport("TSCLIB.dll", EntryPoint = "openport")]
        public extern static int openport(String printername);

        [DllImport("TSCLIB.dll", EntryPoint = "barcode")]
        public extern static int barcode(String x, String y, String type,
                                                 String height, String readable, String rotation,
                                                 String narrow, String wide, String code);

        [DllImport("TSCLIB.dll", EntryPoint = "clearbuffer")]
        public extern static int clearbuffer();

        [DllImport("TSCLIB.dll", EntryPoint = "closeport")]
        public extern static int closeport();

        [DllImport("TSCLIB.dll", EntryPoint = "downloadpcx")]
        public extern static int downloadpcx(String filename, String image_name);

        [DllImport("TSCLIB.dll", EntryPoint = "formfeed")]
        public extern static int formfeed();

        [DllImport("TSCLIB.dll", EntryPoint = "nobackfeed")]
        public extern static int nobackfeed();

        [DllImport("TSCLIB.dll", EntryPoint = "printerfont")]
        public extern static int printerfont(String x, String y, String fonttype,
                                             String rotation, String xmul, String ymul,
                                             String text);

        [DllImport("TSCLIB.dll", EntryPoint = "printlabel")]
        public extern static int printlabel(String set, String copy);

        [DllImport("TSCLIB.dll", EntryPoint = "sendcommand")]
        public extern static int sendcommand(String printercommand);

        [DllImport("TSCLIB.dll", EntryPoint = "setup")]
        public extern static int setup(String width, String height,
                                       String speed, String density,
                                       String sensor, String vertical,
                                       String offset);

        /// <summary>
        /// Unlike the other imports, windowsfont takes numeric coordinates and a numeric font
        /// height. The callers here always pass zero for rotation, style and underline.
        /// </summary>
        [DllImport("TSCLIB.dll", EntryPoint = "windowsfont")]
        public extern static int windowsfont(int x, int y, int fontheight,
                                             int rotation, int fontstyle, int fontunderline,
                                             String szFaceName, string content);


        /// <summary>
        /// message holds rows separated by '@'. Each row holds cells that start with '{', and each
        /// cell is comma-separated key:value properties, then '}', then the cell text, e.g.
        /// {fontSize:"12",top:1.5,left:0.2,printtype:"text"}Hello.
        /// </summary>
        public bool PrintImage(string printerName, string message, string pageWidth, string pageHeight, string isLabelPrint)
        {
            string barCodeContent = "";
            int left = 0;
            int top = 0;
            Boolean qrBarcode = false;
            string qrBarcodeContent = "";
            int qrLeft = 0;
            int qrTop = 0;

            //印刷枚数
            int fileCount = GetFlotQuantity(message);

            // Only the exact string "false" forces a single label. Any other value prints the
            // quantity read from the message.
            if(isLabelPrint=="false")
            {
                fileCount=1;
            }
            Logger.WriteLine(fileCount.ToString());
            
            // Each pass opens the port, builds and prints one complete label, and closes the port.
            // A quantity of 3 therefore produces three separate open-print-close sequences
            // numbered 1 to 3.
            for (int g=1;g<=fileCount;g++)
            {
                // Code content and the QR flag are reset at the start of each pass. Positions are
                // only overwritten when a barcode or QR cell is found again.
                barCodeContent = "";
                qrBarcode = false;
                qrBarcodeContent = "";
                openport(printerName);
                // Only width and height come from the caller; the other setup values are fixed.
                setup(pageWidth, pageHeight, "4", "8", "0", "2", "0");
                clearbuffer();
                string[] strBody = message.Split('@');

                // １行毎
                foreach (string body in strBody)
                {
                    // These values are declared per row, not per cell. A cell that omits fontSize,
                    // top or left reuses the value from the cell before it in the same row, and a
                    // fQuantity mark also carries over to later cells in that row.
                    int fontSize = 0;
                    int top_line = 0;
                    int left_line = 0;
                    string printType = "";
                    string brBody = body.Trim();
                    string columnInfo = "";

                    // Rows without '{' are skipped. Splitting on '{' yields an empty first piece
                    // when the row starts with '{', and the check below drops it.
                    if (body.Contains("{") && body.Length > 0)
                    {
                        // １行情報
                        string[] lineInfos = body.Split('{');
                        foreach (string lineInfo in lineInfos)
                        {
                            if (lineInfo != "" && lineInfo.Length > 0)
                            {
                                string colBody = lineInfo.Trim();
                                // text is everything after the first '}', "Hello" in the example.
                                // If there is no '}', IndexOf returns -1 and text is the whole
                                // trimmed cell.
                                string text = colBody.Substring(colBody.IndexOf("}") + 1);
                                // Properties are split on the raw cell, so the last piece also
                                // carries the '}' and the text. The key checks below are substring
                                // tests tried in order, so the first key found in a piece decides
                                // how it is read.
                                string[] colInfos = lineInfo.Split(',');

                                foreach (string colInfo in colInfos)
                                {
                                    if (colInfo.Contains("fontSize"))
                                    {
                                        // The slice starts two characters after ':' and drops the
                                        // last character, so the value must be wrapped in one
                                        // character on each side. For fontSize:"12" the colon is
                                        // at 8, so the slice starts at 10 with length 2 and gives
                                        // 12.
                                        fontSize = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 2,colInfo.Length-1-(colInfo.IndexOf(":")+2))));
                                    }
                                    else if (colInfo.Contains("top"))
                                    {
                                        // top and left are multiplied by 100 and rounded, and left
                                        // also gets 30 added. For example, top:1.5 gives 150 and
                                        // left:0.2 gives 50.
                                        top_line = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 1)) * 100);
                                    }
                                    else if (colInfo.Contains("left"))
                                    {
                                        left_line = Convert.ToInt32(Double.Parse(colInfo.Substring(colInfo.IndexOf(":") + 1)) * 100)+30;
                                    }
                                    else if (colInfo.Contains("printtype"))
                                    {
                                        // The slice ends one character before the '}', so
                                        // printtype must be the last property in the cell. For
                                        // printtype:"barcode"}123 the colon is at 9 and '}' at 19,
                                        // giving start 11 and length 7, which is barcode.
                                        printType = colInfo.Substring(colInfo.IndexOf(":") + 2, colInfo.IndexOf("}") - 1 - colInfo.IndexOf(":") - 2);
                                        if (printType.Equals("barcode"))
                                        {
                                            // The code content is the text after the first '$', so
                                            // "abc$123" gives 123. Without a '$' the whole text is
                                            // used.
                                            if (text.Contains("$"))
                                            {
                                                barCodeContent = text.Substring(text.IndexOf("$") + 1);
                                            }
                                            else
                                            {
                                                barCodeContent = text;
                                            }
                                            // The names are crossed: left receives the vertical
                                            // top_line and top receives the horizontal left_line.
                                            // The barcode call later passes top as x and left as
                                            // y, so x still comes from the cell's left value and y
                                            // from its top value.
                                            left = top_line;
                                            top = left_line;
                                        }
                                        else if (printType.Equals("qrbarcode")) {
                                            qrBarcode = true;
                                            if (text.Contains("$"))
                                            {
                                                qrBarcodeContent= text.Substring(text.IndexOf("$") + 1);
                                            }
                                            else
                                            {
                                                qrBarcodeContent = text;
                                            }
                                            // This uses the same crossing as the barcode. The
                                            // QRCODE command puts qrTop first and qrLeft second,
                                            // so x comes from left and y from top.
                                            qrLeft = top_line;
                                            qrTop = left_line;
                                        }
                                    }
                                    else if(colInfo.Contains("column") && colInfo.Contains("fQuantity"))
                                    {
                                        columnInfo = "fQuantity";
                                    }
                                }
                                // A cell is drawn as text only when it has a non-zero font size
                                // and is not a code cell. The height passed is fontSize * 3, so 12
                                // becomes 36.
                                if(printType!="barcode"&&printType!="qrbarcode"&&fontSize!=0)
                                {
                                    // A quantity cell prints its copy number before its text, so
                                    // on pass 2 a cell reading 5 shows 2/5.
                                    if (columnInfo == "fQuantity")
                                    {
                                        Logger.WriteLine(lineInfo + "left:" + left_line.ToString() + "top:" + top_line.ToString() + g.ToString() + "/" + text);
                                        windowsfont(left_line, top_line, fontSize * 3, 0, 0, 0, "ARIAL", g.ToString() + "/" + text);
                                    }
                                    else
                                    {
                                        Logger.WriteLine(lineInfo + "left:" + left_line.ToString() + "top:" + top_line.ToString() +text);
                                        windowsfont(left_line, top_line, fontSize * 3, 0, 0, 0, "ARIAL", text);
                                    }
                                }
                            }
                        }
                    }
                }
                //--------------帳票タイトル印刷end--------------

                //--------------バーコード印刷start-------------
                Logger.WriteLine("barCodeContent"+barCodeContent);
                Logger.WriteLine(top.ToString());
                Logger.WriteLine(left.ToString());
                // Each barcode cell overwrites the content and position, so only the last one in
                // the message is printed. Another 30 is added to x here, so left:0.2 ends at 80.
                if (barCodeContent != "")
                {
                    top = top +30;
                    barcode(top.ToString(), left.ToString(), "EAN13", "50", "1", "0", "2", "2", barCodeContent);
                }
                Logger.WriteLine(qrBarcode.ToString());
                // string.Format inserts the QR content into the quoted argument of a raw command,
                // which is sent as is.
                if (qrBarcode && qrBarcodeContent.Length > 0)
                {
                    string qrCode = "QRCODE " + qrTop.ToString() + "," + qrLeft.ToString() + ",L,5,A,0,M1,S3,\"{0}\"\n";
                    string qrCodePrint = string.Format(qrCode, qrBarcodeContent);
                    Logger.WriteLine(qrCodePrint);
                    sendcommand(qrCodePrint);
                }

                // DIRECTION and printlabel go out after all drawing. The port is then closed
                // before the next pass reopens it.
                sendcommand("DIRECTION 1\n");
                printlabel("1", "1");

                closeport();
            }
            return true;
        }

        /// <summary>
        /// Walks the same row and cell structure as PrintImage and returns the text of the last
        /// cell marked with both column and fQuantity, converted to an integer. With no such cell
        /// the count stays 1. Convert.ToInt32 rounds half to even, so "2.5" gives 2, and
        /// non-numeric text makes Double.Parse throw.
        /// </summary>
        public int GetFlotQuantity(string message) {
            int fileCount = 1;
            string[] strBody = message.Split('@');
            foreach (string body in strBody)
            {
                string brBody = body.Trim();
                if (body.Contains("{") && body.Length > 0)
                {
                    // １行情報
                    string[] lineInfos = body.Split('{');
                    foreach (string lineInfo in lineInfos)
                    {
                        if (lineInfo != "" && lineInfo.Length > 0)
                        {
                            string colBody = lineInfo.Trim();
                            string text = colBody.Substring(colBody.IndexOf("}") + 1);
                            string[] colInfos = lineInfo.Split(',');

                            foreach (string colInfo in colInfos)
                            {
                                if (colInfo.Contains("column") && colInfo.Contains("fQuantity"))
                                {
                                    fileCount = Convert.ToInt32(Double.Parse(text));
                                }
                            }
                        }
                    }
                }
            }
            return fileCount;
        }

        //該当printerに渡して、印刷処理を行う
        public bool Print(string printerName, string str, string code, string qrCode)
        {
            // Lays out a fixed label. str is split on '@' and each index from 0 to 7 has
            // hard-coded positions. code and qrCode are also split on '@', and only their first
            // parts are printed.
            openport(printerName);
            setup("100", "45", "4", "8", "0", "0", "0");
            clearbuffer();

            string[] barCode = code.Split('@');

            string[] spStr = str.Split('@');

            for (int i = 0; i < spStr.Length; i++)
            {
                string temStr = spStr[i];
                // Three spaces are replaced first, then two. A run of four spaces becomes one, but
                // a run of five ends as two.
                temStr = temStr.Replace("   ", " ");
                temStr = temStr.Replace("  ", " ");
                if (temStr.Length > 0)
                {
                    // The segment index picks the placement. Segments past index 7 match no case
                    // and are dropped, and empty segments are skipped by the check above.
                    switch (i)
                    {
                        case 0:
                            // Rows 0, 1 and 3 split on '!' and draw only pieces 1 and 2, so
                            // anything before the first '!' is never printed; "x!Name!Price" draws
                            // Name and Price.
                            string[] tempText0 = temStr.Split('!');
                            for (int tempI = 0; tempI < tempText0.Length; tempI++)
                            {
                                string tempTStr = tempText0[tempI];
                                if (tempTStr != string.Empty)
                                {
                                    if (tempI == 1)
                                    {
                                        windowsfont(80, 0, 30, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                    else if (tempI == 2)
                                    {
                                        // Asterisks are stripped from this piece, which is always
                                        // drawn at height 50.
                                        tempTStr = tempTStr.Replace("*", "");
                                        windowsfont(150, 0, 50, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                }
                            }
                            break;
                        case 1:
                            string[] tempText1 = temStr.Split('!');
                            for (int tempI = 0; tempI < tempText1.Length; tempI++)
                            {
                                string tempTStr = tempText1[tempI];
                                if (tempTStr != string.Empty)
                                {
                                    if (tempI == 1)
                                    {
                                        windowsfont(80, 60, 30, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                    else if (tempI == 2)
                                    {
                                        int fontHight = 30;
                                        // An asterisk raises this piece's height from 30 to 40 and
                                        // is then removed, so "*120" prints 120 at height 40.
                                        if (tempTStr.Contains("*"))
                                        {
                                            fontHight = 40;
                                        }
                                        tempTStr = tempTStr.Replace("*", "");
                                        windowsfont(300, 60, fontHight, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                }
                            }
                            break;
                        case 2:
                            // Single-piece rows drop every '!' and print the rest as one string at
                            // a fixed spot.
                            temStr = temStr.Replace("!", "");
                            windowsfont(80, 110, 30, 0, 0, 0, "ARIAL", temStr);
                            break;
                        case 3:
                            string[] tempText3 = temStr.Split('!');
                            for (int tempI = 0; tempI < tempText3.Length; tempI++)
                            {
                                string tempTStr = tempText3[tempI];
                                if (tempTStr != string.Empty)
                                {
                                    if (tempI == 1)
                                    {
                                        // Only the pair "**" is removed here, so a lone '*' is
                                        // still printed.
                                        tempTStr = tempTStr.Replace("**", "");
                                        windowsfont(300, 100, 60, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                    else if (tempI == 2)
                                    {
                                        windowsfont(500, 110, 40, 0, 0, 0, "ARIAL", tempTStr);
                                    }
                                }
                            }
                            break;
                        case 4:
                            temStr = temStr.Replace("!", "");
                            windowsfont(80, 150, 30, 0, 0, 0, "ARIAL", temStr);
                            break;
                        case 5:
                            temStr = temStr.Replace("!", "");
                            windowsfont(80, 190, 30, 0, 0, 0, "ARIAL", temStr);
                            break;
                        case 6:
                            temStr = temStr.Replace("!", "");
                            windowsfont(520, 240, 30, 0, 0, 0, "ARIAL", temStr);
                            break;
                        case 7:
                            temStr = temStr.Replace("!", "");
                            windowsfont(80, 240, 25, 0, 0, 0, "ARIAL", temStr);
                            break;

                    }
                }

            }
            // The barcode is drawn only when code splits into at least three parts, and even then
            // only its first part is used.
            if (barCode.Length > 2)
            {
                barcode("300", "170", "EAN13", "50", "1", "0", "2", "2", barCode[0]);
            }
            // The QR command is always sent, using the first '@' part of qrCode even when that
            // part is empty.
            string[] spQrStr = qrCode.Split('@');
            string qrCodePrintStr = string.Format("QRCODE 570,50,L,5,A,0,M1,S3,\"{0}\"\n", spQrStr[0]);
            sendcommand(qrCodePrintStr);

            sendcommand("DIRECTION 1\n");
            printlabel("1", "1");

            closeport();
            return true;
        }
    }
}
