/*
 * Loads an image file and returns a new bitmap scaled to a given width with the aspect ratio kept,
 * drawn with high-quality bicubic interpolation; the caller owns the returned bitmap.
 */
using System.Drawing;
using System.IO;

namespace PriviZo.Functions.ImageEdit
{
    /// <summary>
    /// 图片处理
    /// </summary>
    public class ImageManage
    {
        /// <summary>
        /// 按宽度等比例缩放图片
        /// </summary>
        public static Image ZoonInByWeidth(string file, int width)
        {
            // From a stream: GDI+ under Mono opens a path itself, without MONO_IOMAP's backslashes.
            using (FileStream stream = File.OpenRead(file))
            using (Image source = Image.FromStream(stream))
            {
                // The multiplication runs in 64 bits so large sizes cannot overflow, and the
                // division truncates: an 800x600 image at width 200 gives 600*200/800 = 150.
                int height = (int)((long)source.Height * width / source.Width);
                // A very wide image can truncate to 0, which Bitmap rejects, so 1 is the floor.
                if (height < 1)
                {
                    height = 1;
                }
                Bitmap image = new Bitmap(width, height);
                using (Graphics g = Graphics.FromImage(image))
                {
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                    g.DrawImage(source, 0, 0, width, height);
                }
                return image;
            }
        }
    }
}
