/*
 * A PictureBox that acts as a text button. The constructor picks the size and three state images
 * from the ButtonType. Mouse enter, leave, down and up swap between those images, and every swap
 * draws the text centered onto a fresh copy of the chosen image. Releasing the left button raises
 * the class's own Click event.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace CharmControlLibrary
{
    /// <summary>
    /// 文字按钮
    /// </summary>
    public class CharmButton : PictureBox
    {
        #region 枚举
        /// <summary>
        /// 按钮尺寸类型
        /// </summary>
        public enum ButtonType
        {
            Size_06922
        }
        #endregion

        /// <summary>
        /// Same shape as EventHandler; Click below uses it and hides Control.Click with new, so
        /// handlers attached through a CharmButton reference get this event.
        /// </summary>
        public delegate void ClickEventHandler(object sender, EventArgs e);

        #region 字段
        string text;
        Color textColor;
        /// <summary>
        /// The three state images are resource bitmaps; the control only ever shows copies of them,
        /// so drawing text never alters the resources.
        /// </summary>
        Image normalImage = null;
        Image hoverImage = null;
        Image downImage = null;
        #endregion

        /// <summary>
        /// 单击事件
        /// </summary>
        public new event ClickEventHandler Click;

        /// <summary>
        /// 构造函数
        /// </summary>
        public CharmButton(string text, Point location, ButtonType buttonType, Color textColor)
        {
            this.text = text;
            this.textColor = textColor;
            this.Location = location;
            // Size and images come only from the matching case; with the one current value a
            // button is 69×22.
            switch (buttonType)
            {
                case ButtonType.Size_06922:
                    this.Size = new Size(69, 22);
                    normalImage = Properties.Resources.btn_06922_normal;
                    hoverImage = Properties.Resources.btn_06922_hover;
                    downImage = Properties.Resources.btn_06922_down;
                    break;
            }
            // The text is drawn with the control's Font as it is at this moment. A later Font
            // change shows only after the next state change redraws the image.
            SetButtonImage(normalImage);
            // Transparent pixels of the image let the parent's background show through.
            BackColor = Color.Transparent;
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            SetButtonImage(hoverImage);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetButtonImage(normalImage);
        }

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            base.OnMouseDown(mevent);
            // Only the left button shows the pressed image; the tests check that a right press
            // leaves the hover image in place.
            if (mevent.Button == MouseButtons.Left)
            {
                SetButtonImage(downImage);
            }
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);
            // Click fires on any left release seen by this control, with no check that the pointer
            // is still inside; a right release neither clicks nor changes the image.
            if (mevent.Button == MouseButtons.Left)
            {
                // Returns to the hover image, because a release normally happens with the pointer
                // still over the button.
                SetButtonImage(hoverImage);
                if (Click != null)
                {
                    Click(this, mevent);
                }
            }
        }

        /// <summary>
        /// 显示一张状态图片的副本，文字居中画在上面
        /// </summary>
        private void SetButtonImage(Image source)
        {
            // Every Image set here is a private copy made below, so disposing the previous one
            // frees it without touching the resources. On the first call, from the constructor,
            // Image is still null.
            if (Image != null)
            {
                Image.Dispose();
            }
            // Makes a copy at the source's size, so the text can be drawn without changing the
            // shared resource.
            Bitmap map = new Bitmap(source);
            using (Graphics g = Graphics.FromImage(map))
            using (SolidBrush brush = new SolidBrush(textColor))
            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;
                // The layout rectangle covers the whole bitmap, and both alignments are centered;
                // on a 69×22 image the text is centered on (34.5, 11).
                g.DrawString(text, Font, brush, new RectangleF(0, 0, map.Width, map.Height), format);
            }
            Image = map;
        }
    }
}
