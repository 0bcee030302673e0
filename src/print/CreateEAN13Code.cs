/*
 * Makes an EAN-13 barcode bitmap with its digits printed underneath, through ZXing: Magnify is the
 * width of the narrowest bar in pixels, Heigth the height of the image and FontSize the pixel size of
 * the digits. Twelve digits get their check digit added; thirteen must carry a valid one.
 */
using System.Drawing;
using ZXing;
using ZXing.Common;
using ZXing.Rendering;

namespace Print
{
    /// <summary>
    /// 生成EAN13条码
    /// </summary>
    public class CreateEAN13Code
    {
        public int Magnify = 1;
        public int Heigth = 80;
        public int FontSize = 12;

        /// <summary>
        /// 生成条码图片
        /// </summary>
        /// <param name="code">条码</param>
        /// <returns></returns>
        public Bitmap GetCodeImage(string code)
        {
            BarcodeWriter writer = new BarcodeWriter();
            writer.Format = BarcodeFormat.EAN_13;
            writer.Options = new EncodingOptions
            {
                // 95个模块加左右各9个模块空白
                Width = 113 * Magnify,
                Height = Heigth,
                Margin = 9 * Magnify,
                PureBarcode = false
            };
            writer.Renderer = new BitmapRenderer { TextFont = new Font("Arial", FontSize, GraphicsUnit.Pixel) };
            return writer.Write(code);
        }
    }
}
