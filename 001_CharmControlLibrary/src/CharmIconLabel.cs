/*
 * Draws a small label control, an icon followed by a line of text, over the matching patch of a
 * larger background image so it blends into what lies behind it. Both constructors store their
 * data and call InitializeSetting, which places the control and calls Paint. Every property setter
 * and mouse handler changes some state and then calls Paint again. In CheckBox mode the mouse
 * handlers move between four states that each pick one bundled image, and a mouse-up toggles
 * Checked and raises Click.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CharmCommonMethod;

namespace CharmControlLibrary
{
    public class CharmIconLabel : PictureBox
    {
        public enum IconType
        {
            Title,
            CheckBox
        }

        public enum IconState
        {
            Unchecked_Normal,
            Unchecked_Hover,

            Checked_Normal,
            Checked_Hover
        }

        /// <summary>
        /// Icon drawn at the left; in CheckBox mode Paint overwrites it on every call with the
        /// image chosen by the state.
        /// </summary>
        Image imgIcon;
        String txtText;
        Color colorText;
        Font fontText;
        Point pointPosition = new Point(0, 0);

        /// <summary>
        /// Full background image the control cuts its own patch from, at its Left and Top.
        /// </summary>
        Image imgBKG;
        /// <summary>
        /// Title is the enum's default value, so the first constructor leaves the control in Title
        /// mode with the Unchecked_Normal state.
        /// </summary>
        IconType type;
        IconState state;
        public override string Text
        {
            get
            {
                return txtText;
            }
            set
            {
                txtText = value;
                // A longer or shorter text changes Size in Paint, and a changed Size makes Paint
                // take a new background cut.
                Paint(this.state);
            }
        }
        public Point Position
        {
            get
            {
                return pointPosition;
            }
            set
            {
                pointPosition = value;
                Location = pointPosition;
                // The cut is taken at Left and Top, so Paint must take it again at the new place.
                BackgroundImage = null;
                Paint(state);
            }
        }

        bool bChecked;
        public bool Checked
        {
            get
            {
                return bChecked;
            }
            set
            {
                // Setting Checked from code always lands on a Normal state, even while the pointer
                // is over the control.
                bChecked = value;
                if (bChecked)
                {
                    state = IconState.Checked_Normal;
                }
                else
                {
                    state = IconState.Unchecked_Normal;
                }
                Paint(state);
            }
        }
        public Point CustomIconPosition
        {
            set
            {
                // Paint uses this only when X is above zero, and CheckBox mode replaces it with
                // (4, 4), so it takes effect only for Title.
                iconCustomPosition = value;
                Paint(state);
            }
        }

        Image imgCheckBox_Unchecked_Normal;
        Image imgCheckBox_Unchecked_highlight;
        Image imgCheckBox_Checked_Normal;
        Image imgCheckBox_Checked_highlight;
        Point iconCustomPosition;
        public CharmIconLabel(Image icon, String text, Color color, Font font, Point point, Image imgBKG)
        {
            pointPosition = point;
            imgIcon = icon;
            txtText = text;
            fontText = font;
            colorText = color;
            // new Bitmap makes the control's own copy of the caller's background.
            this.imgBKG = new Bitmap(imgBKG) ;

            InitializeSetting();
        }

        public CharmIconLabel(String text, Color color, Font font, Point point, Image imgBKG, IconType iconType, IconState iconState)
        {
            pointPosition = point;
            txtText = text;
            colorText = color;
            this.fontText = font;
            this.imgBKG = new Bitmap(imgBKG);
            this.type = iconType;
            this.state = iconState;


            if (iconType == IconType.CheckBox)
            {
                imgCheckBox_Unchecked_Normal = Properties.Resources.checkbox_normal;
                imgCheckBox_Unchecked_highlight = Properties.Resources.checkbox_hightlight;
                imgCheckBox_Checked_Normal = Properties.Resources.checkbox_tick_normal;
                imgCheckBox_Checked_highlight = Properties.Resources.checkbox_tick_highlight;
            }

            InitializeSetting();
        }

        /// <summary>
        /// 初始化控件显示属性
        /// </summary>
        public void InitializeSetting()
        {
            // Location must be set before Paint, because Paint cuts the background at Left and
            // Top.
            Location = pointPosition;
            Paint(state);
        }

        /// <summary>
        /// Click hides the base Control.Click through new, and only OnMouseUp raises it, in
        /// CheckBox mode, after the toggle has been painted.
        /// </summary>
        public delegate void ClickEventHandler(object sender, EventArgs e);
        /// <summary>
        /// 按下
        /// </summary>
        public new event ClickEventHandler Click;

        /// <summary>
        /// 鼠标移入
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            if (type == IconType.CheckBox)
            {
                // Checked_Normal becomes Checked_Hover; any other state, Checked_Hover included,
                // becomes Unchecked_Hover.
                if (state == IconState.Checked_Normal)
                {
                    state = IconState.Checked_Hover;
                }
                else
                {
                    state = IconState.Unchecked_Hover;
                }
                Paint(this.state);
            }
        }

        /// <summary>
        /// 鼠标移出
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (type == IconType.CheckBox)
            {
                // Leaving drops the hover part of the state but keeps the checked or unchecked
                // side.
                if (state == IconState.Checked_Hover || state == IconState.Checked_Normal)
                {
                    state = IconState.Checked_Normal;
                }
                else
                {
                    state = IconState.Unchecked_Normal;
                }
                Paint(this.state);
            }
        }

        /// <summary>
        /// 单击按钮
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (type == IconType.CheckBox)
            {
                // The toggle reads either checked state, so Checked set while hovering still toggles.
                if (state == IconState.Checked_Hover || state == IconState.Checked_Normal)
                {
                    // The new state is a hover one because the pointer is still over the control.
                    // bChecked is set directly, so the Checked setter's Normal state and its extra
                    // repaint are skipped.
                    state = IconState.Unchecked_Hover;
                    bChecked = false;
                }
                else
                {
                    state = IconState.Checked_Hover;
                    bChecked = true;

                }
                Paint(this.state);

                if (Click != null)//要看看是否为null
                    Click(this, e);//有就发送，没有就不发送
            }
        }

        private new void Paint(IconState state)
        {
            //获取字符串的长度
            using (Bitmap measure = new Bitmap(100, 30))
            using (Graphics g = Graphics.FromImage(measure))
            {
                // The 100x30 bitmap only supplies a Graphics to measure with. Width is 30 plus the
                // text width rounded by Convert.ToInt32: text measuring 60.4 gives 30 + 60 = 90.
                // Height is fixed at 25.
                SizeF sizef = g.MeasureString(txtText, fontText);
                Size = new Size(30 + Convert.ToInt32(sizef.Width), 25);
            }
            int intX = 25;
            int intY = 4;
            Point point = new Point(5, 5);
            if (iconCustomPosition.X > 0)
                point = iconCustomPosition;
            Size size = new Size(16, 16);
            if (type != IconType.Title)
            {
                // CheckBox mode draws a 17x17 box at (4, 4) in place of the 16x16 icon at (5, 5),
                // and takes its image from the state passed in.
                point = new Point(4, 4);
                size = new Size(17, 17);
                intX = 22;
                intY = 4;
                switch (state)
                {
                    case IconState.Unchecked_Normal:
                        imgIcon = imgCheckBox_Unchecked_Normal;
                        break;

                    case IconState.Unchecked_Hover:
                        imgIcon = imgCheckBox_Unchecked_highlight;
                        break;
                    case IconState.Checked_Normal:
                        imgIcon = imgCheckBox_Checked_Normal;
                        break;

                    case IconState.Checked_Hover:
                        imgIcon = imgCheckBox_Checked_highlight;
                        break;
                }
            }
            // The cut is taken on the first paint and again whenever the text has changed the size;
            // other paints draw over that same cut.
            if (BackgroundImage == null || BackgroundImage.Size != Size)
                BackgroundImage = ImageOperation.GetPartOfImage(imgBKG, Width, Height, Left, Top);
            // Drawing goes onto a copy, so the cached background cut keeps no icon or text for the
            // next paint.
            Bitmap map = new Bitmap(BackgroundImage);
            using (Graphics g = Graphics.FromImage(map))
            using (Brush brush = new SolidBrush(colorText))
            {
                g.DrawImage(imgIcon, new Rectangle(point, size));
                // Text starts at x 25 for Title or 22 for CheckBox, with y at 4.
                g.DrawString(txtText, fontText, brush, new Point(intX, intY));
            }
            // The old Image is always an earlier map of this method, so it can be freed.
            if (Image != null)
                Image.Dispose();
            Image = map;
        }
        
        /// <summary>
        /// 设置状态
        /// </summary>
        /// <param name="icon">图标</param>
        /// <param name="text">状态名称</param>
        public void SetState(Image icon, String  text)
        {
            // In CheckBox mode Paint replaces imgIcon from the state, so the icon passed here
            // shows only in Title mode.
            imgIcon = icon;
            txtText = text;
            Paint(this.state);
        }
    }
}
