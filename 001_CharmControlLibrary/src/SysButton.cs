/*
 * Displays a title-bar style button as a picture that changes with the mouse and raises its own
 * Click on a left-button release. The constructor stores the position and button type, and
 * InitializeButton picks the size and the normal, hover and down images for that type. The mouse
 * overrides then call SetButtonImage, which releases the picture currently shown and displays a
 * fresh Bitmap copy of the matching stored image. The stored images serve only as templates and
 * are not shown directly.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace CharmControlLibrary
{
    /// <summary>
    /// 系统按钮
    /// </summary>
    public class SysButton : PictureBox
    {
        #region 枚举
        /// <summary>
        /// 系统按钮类型
        /// </summary>
        public enum ButtonType
        {
            Skin,
            Feadback,
            SystemMenu,
            Minimum,
            Maximum,
            Close
        }
        /// <summary>
        /// Selects which stored image SetButtonImage copies: Normal on construction and mouse
        /// leave, Hover on enter and after a left release, Down while the left button is pressed.
        /// </summary>
        public enum ButtonState
        {
            Normal,
            Hover,
            Down
        }
        #endregion

        /// <summary>
        /// Same shape as EventHandler; the Click event below uses it and is raised only from
        /// OnMouseUp.
        /// </summary>
        public delegate void ClickEventHandler(object sender, EventArgs e);

        #region 字段
        /// <summary>
        /// Copied into Location by InitializeButton and not read anywhere else.
        /// </summary>
        Point location = new Point(0, 0);
        ButtonType buttonType;
        /// <summary>
        /// The three template images are set once by InitializeButton; they stay null if buttonType
        /// matches none of its cases.
        /// </summary>
        Image normalImage = null;
        Image hoverImage = null;
        Image downImage = null;
        #endregion

        #region 状态与事件
        /// <summary>
        /// 按钮状态
        /// </summary>
        private ButtonState buttonState;

        /// <summary>
        /// 单击事件
        /// </summary>
        public event ClickEventHandler Click;
        #endregion

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="point"></param>
        /// <param name="buttonType"></param>
        public SysButton(Point point, ButtonType buttonType)
        {
            location = point;
            this.buttonType = buttonType;

            // buttonState is set only here, so later image changes go straight to SetButtonImage
            // without updating it.
            buttonState = ButtonState.Normal;
            // Must run after the assignments above, because InitializeButton reads location,
            // buttonType and buttonState.
            InitializeButton();
        }

        /// <summary>
        /// 初始化按钮
        /// </summary>
        private void InitializeButton()
        {
            this.Location = location;
            // Every type gets a 31x23 frame except Close, which is 45x23.
            switch (buttonType)
            {
                case SysButton.ButtonType.Skin:
                    {
                        this.Size = new Size(31, 23);
                        normalImage = Properties.Resources.sysbtn_skin_normal;
                        hoverImage = Properties.Resources.sysbtn_skin_hover;
                        downImage = Properties.Resources.sysbtn_skin_down;
                    }
                    break;

                case SysButton.ButtonType.Feadback:
                    {
                        this.Size = new Size(31, 23);
                        normalImage = Properties.Resources.sysbtn_feedback_normal;
                        hoverImage = Properties.Resources.sysbtn_feedback_hover;
                        downImage = Properties.Resources.sysbtn_feedback_down;
                    }
                    break;

                case SysButton.ButtonType.SystemMenu:
                    {
                        this.Size = new Size(31, 23);
                        normalImage = Properties.Resources.sysbtn_menu_normal;
                        hoverImage = Properties.Resources.sysbtn_menu_hover;
                        downImage = Properties.Resources.sysbtn_menu_down;
                    }
                    break;

                case SysButton.ButtonType.Minimum:
                    {
                        this.Size = new Size(31, 23);
                        normalImage = Properties.Resources.sysbtn_min_normal;
                        hoverImage = Properties.Resources.sysbtn_min_hover;
                        downImage = Properties.Resources.sysbtn_min_down;
                    }
                    break;

                case SysButton.ButtonType.Maximum:
                    {
                        this.Size = new Size(31, 23);
                        normalImage = Properties.Resources.sysbtn_feedback_normal;
                        hoverImage = Properties.Resources.sysbtn_feedback_hover;
                        downImage = Properties.Resources.sysbtn_feedback_down;
                    }
                    break;

                case SysButton.ButtonType.Close:
                    {
                        this.Size = new Size(45, 23);
                        normalImage = Properties.Resources.sysbtn_close_normal;
                        hoverImage = Properties.Resources.sysbtn_close_hover;
                        downImage = Properties.Resources.sysbtn_close_down;
                    }
                    break;
            }
			
            // Comes after the switch so the templates are already loaded when the first Normal
            // copy is made.
            SetButtonImage(buttonState);
			
            // Lets the parent's background show through the transparent parts of the button
            // images.
            BackColor = Color.Transparent;
        }

        /// <summary>
        /// 鼠标进入
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseEnter(EventArgs e)
        {
            // The base call runs first so outside MouseEnter subscribers are still notified.
            base.OnMouseEnter(e);
            SetButtonImage(SysButton.ButtonState.Hover);
        }

        /// <summary>
        /// 鼠标离开
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetButtonImage(SysButton.ButtonState.Normal);
        }

        /// <summary>
        /// 鼠标按下
        /// </summary>
        /// <param name="mevent"></param>
        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            base.OnMouseDown(mevent);
            // Only the left button shows the pressed image; right or middle presses leave the
            // hover image in place.
            if (mevent.Button == System.Windows.Forms.MouseButtons.Left)
            {
                SetButtonImage(SysButton.ButtonState.Down);
            }
        }
        /// <summary>
        /// 鼠标弹起
        /// </summary>
        /// <param name="mevent"></param>
        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);
            if (mevent.Button == System.Windows.Forms.MouseButtons.Left)
            {
                // The pointer is still over the button, so it goes back to Hover; the image
                // changes before handlers run, and mevent is passed on, so handlers can cast it to
                // MouseEventArgs.
                SetButtonImage(SysButton.ButtonState.Hover);
                if (Click != null)
                {
                    Click(this, mevent);
                }
            }
        }

        /// <summary>
        /// 根据按钮状态设置按钮图片
        /// </summary>
        /// <param name="state"></param>
        private void SetButtonImage(SysButton.ButtonState state)
        {
            // Each copy made below belongs to the control, so the previous one is disposed before
            // the next one replaces it; the templates are never disposed here.
            if (Image != null)
            {
                Image.Dispose();
            }
            // Each case makes a new Bitmap from a template, so disposing the shown image later
            // leaves the template usable.
            switch (state)
            {
                case SysButton.ButtonState.Normal:
                    {
                        Image = new Bitmap(normalImage);
                    }
                    break;

                case SysButton.ButtonState.Hover:
                    {
                        Image = new Bitmap(hoverImage);
                    }
                    break;

                case SysButton.ButtonState.Down:
                    {
                        Image = new Bitmap(downImage);
                    }
                    break;
            }
        }
	}
}
