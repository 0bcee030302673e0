/*
 * Image steps used before a rendered receipt or tag is sent to a printer: RgbToGrayScale turns a
 * bitmap into shades of grey (luminance 0.299 R + 0.587 G + 0.114 B), and OtsuThreshold turns a
 * grey bitmap into pure black and white at the threshold Otsu's method picks from its histogram.
 */
using System.Drawing;

namespace Print
{
    /// <summary>
    /// 图像处理
    /// </summary>
    public class ImageTransform
    {
        /// <summary>
        /// 灰度化
        /// </summary>
        /// <param name="bmp">原图</param>
        /// <returns>灰度图</returns>
        public static Bitmap RgbToGrayScale(Bitmap bmp)
        {
            Bitmap gray = new Bitmap(bmp.Width, bmp.Height);
            for (int y = 0; y < bmp.Height; y++)
            {
                for (int x = 0; x < bmp.Width; x++)
                {
                    Color c = bmp.GetPixel(x, y);
                    int g = (int)(c.R * 0.299 + c.G * 0.587 + c.B * 0.114);
                    gray.SetPixel(x, y, Color.FromArgb(g, g, g));
                }
            }
            return gray;
        }

        /// <summary>
        /// 大津法二值化
        /// </summary>
        /// <param name="bmp">灰度图</param>
        /// <returns>黑白图</returns>
        public static Bitmap OtsuThreshold(Bitmap bmp)
        {
            int[] histogram = new int[256];
            for (int y = 0; y < bmp.Height; y++)
            {
                for (int x = 0; x < bmp.Width; x++)
                {
                    histogram[bmp.GetPixel(x, y).R]++;
                }
            }

            int total = bmp.Width * bmp.Height;
            double sum = 0;
            for (int i = 0; i < 256; i++)
            {
                sum += i * (double)histogram[i];
            }
            double sumBack = 0, maxVariance = 0;
            int weightBack = 0, threshold = 127;
            for (int i = 0; i < 256; i++)
            {
                weightBack += histogram[i];
                if (weightBack == 0)
                {
                    continue;
                }
                int weightFore = total - weightBack;
                if (weightFore == 0)
                {
                    break;
                }
                sumBack += i * (double)histogram[i];
                double meanBack = sumBack / weightBack;
                double meanFore = (sum - sumBack) / weightFore;
                double variance = (double)weightBack * weightFore * (meanBack - meanFore) * (meanBack - meanFore);
                if (variance > maxVariance)
                {
                    maxVariance = variance;
                    threshold = i;
                }
            }

            Bitmap result = new Bitmap(bmp.Width, bmp.Height);
            for (int y = 0; y < bmp.Height; y++)
            {
                for (int x = 0; x < bmp.Width; x++)
                {
                    result.SetPixel(x, y, bmp.GetPixel(x, y).R > threshold ? Color.White : Color.Black);
                }
            }
            return result;
        }
    }
}
