/*
 * Cuts a width×height window out of an image at (x, y). The result always has the requested size.
 * Only the part of the window that overlaps the source is copied, at the same offset it has inside
 * the window, and the rest stays transparent.
 */
using System.Drawing;

namespace CharmCommonMethod
{
    /// <summary>
    /// 图片操作
    /// </summary>
    public static class ImageOperation
    {
        /// <summary>
        /// 截取 source 中左上角为 (x, y)、大小为 width×height 的部分；超出 source 的部分为透明
        /// </summary>
        public static Bitmap GetPartOfImage(Image source, int width, int height, int x, int y)
        {
            // A new Bitmap of this form is 32-bit ARGB and starts fully transparent, so pixels
            // that receive no copy keep alpha 0.
            Bitmap part = new Bitmap(width, height);
            // Example: a 10×10 source with x=5, y=5, width 8, height 6 gives (5,5,8,6) ∩
            // (0,0,10,10) = (5,5,5,5).
            Rectangle area = Rectangle.Intersect(new Rectangle(x, y, width, height), new Rectangle(Point.Empty, source.Size));
            if (!area.IsEmpty)
            {
                using (Graphics g = Graphics.FromImage(part))
                {
                    // The destination offset is the overlap's position inside the window: (5−5,
                    // 5−5) = (0,0) in the example, and x=−3 would give a destination X of 3. The
                    // source and destination rectangles have equal sizes, so nothing is scaled.
                    g.DrawImage(source, new Rectangle(area.X - x, area.Y - y, area.Width, area.Height), area, GraphicsUnit.Pixel);
                }
            }
            return part;
        }
    }
}
