using System.Drawing;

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
            using (Image source = Image.FromFile(file))
            {
                int height = (int)((long)source.Height * width / source.Width);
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
