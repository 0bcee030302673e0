/*
 * Makes the QR code bitmaps drawn onto tags and receipts, through QRCoder: version is the QR
 * version asked for (raised by QRCoder when the text needs more room), pixel the size of one module
 * in pixels, and whiteEdge whether the quiet zone is drawn around the code. The icon size and border
 * are kept for callers that pass them; no icon is drawn.
 */
using System.Drawing;
using QRCoder;

namespace Print
{
    /// <summary>
    /// 生成二维码
    /// </summary>
    public class CreateQRCode
    {
        /// <summary>
        /// 生成二维码图片
        /// </summary>
        /// <param name="msg">二维码内容</param>
        /// <param name="version">版本</param>
        /// <param name="pixel">每个模块的像素</param>
        /// <param name="int_icon_size">图标大小</param>
        /// <param name="int_icon_border">图标边框</param>
        /// <param name="whiteEdge">是否留白边</param>
        /// <returns></returns>
        public static Bitmap code(string msg, int version, int pixel, int int_icon_size, int int_icon_border, bool whiteEdge)
        {
            QRCodeGenerator generator = new QRCodeGenerator();
            QRCodeData data;
            try
            {
                data = generator.CreateQrCode(msg, QRCodeGenerator.ECCLevel.M, true, false, QRCodeGenerator.EciMode.Utf8, version);
            }
            catch (QRCoder.Exceptions.DataTooLongException)
            {
                data = generator.CreateQrCode(msg, QRCodeGenerator.ECCLevel.M, true, false, QRCodeGenerator.EciMode.Utf8);
            }
            QRCode qrcode = new QRCode(data);
            return qrcode.GetGraphic(pixel, Color.Black, Color.White, whiteEdge);
        }
    }
}
