/*
 * Builds an input box from a PictureBox that draws a frame image and hosts a borderless TextBox
 * child that holds the real text. The constructors store the position, the type and an optional
 * watermark, then InitializeControl creates the child and hooks its mouse, key and focus events to
 * the handlers here. Mouse enter and leave swap the frame images; together with the focus handlers
 * they clear the grey watermark when the user arrives and restore it when the box is left empty.
 * KeyPress filters keys for the ReadOnly and Integer types, and Text and SetText work directly on
 * the child.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace CharmControlLibrary
{
    /// <summary>
    /// 输入框类
    /// </summary>
    public class cTextBox : PictureBox
    {
        /// <summary>
        /// 输入框类型
        /// </summary>
        public enum InputType
        { 
            Normal,
            ReadOnly,
            Password,
            Integer
        }

        /// <summary>
        /// 最大输入字数
        /// </summary>
        public int MaxLength
        {
            // This is write-only and passes the value on to the child: zero is accepted, and any
            // negative value throws a plain Exception.
            set
            {
                if (value >= 0)
                {
                    inputTextBox.MaxLength = value;
                }
                else
                {
                    throw new Exception("属性MaxLength必须为非负整数.");
                }
            }
        }

        /// <summary>
        /// Forwards to the child, so while the watermark is showing, the getter returns the
        /// watermark string.
        /// </summary>
        public override string Text
        {
            get
            {
                return inputTextBox.Text;
            }
            set
            {
                inputTextBox.Text = value;
            }
        }

        /// <summary>
        /// 文本框点
        /// </summary>
        private Point location = new Point(0, 0);

        /// <summary>
        /// 文本框类型
        /// </summary>
        private InputType textBoxType;

        /// <summary>
        /// 水印文字
        /// </summary>
        private string waterMark = null;

        /// <summary>
        /// 文本框正常状态的背景
        /// </summary>
        private Image frameBorderEffect_normal = Properties.Resources.frameBorderEffect_normal;

        /// <summary>
        /// 文本框悬停状态的背景
        /// </summary>
        private Image frameBorderEffect_hover = Properties.Resources.frameBorderEffect_hover;

        /// <summary>
        /// 文本控件
        /// </summary>
        private TextBox inputTextBox;

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="point"></param>
        public cTextBox(Point point)
        {
            // The type keeps its default, Normal (the first member), and no watermark is set.
            location = point;

            InitializeControl();
        }
        public cTextBox(Point point, InputType inputType, string watermark)
        {
            location = point;
            textBoxType = inputType;

            // ReadOnly and Password drop the watermark; for example, Password with "pwd" leaves
            // waterMark null, so no placeholder is ever masked as dots.
            if (inputType != InputType.ReadOnly && inputType != InputType.Password)
            {
                waterMark = watermark;
            }

            InitializeControl();
        }

        /// <summary>
        /// 初始化控件
        /// </summary>
        private void InitializeControl()
        {
            #region 控件
            this.Location = location;
            // The frame is 160x26; the child at (2,3) with size 156x20 leaves 2+156+2 = 160 across
            // and 3+20+3 = 26 down.
            this.Size = new Size(160, 26);
            Image = frameBorderEffect_normal;
            BackColor = Color.Transparent;

            inputTextBox = new TextBox();
            // The watermark starts in DarkGray; the handlers spot it by comparing the text itself,
            // not the colour.
            if (waterMark != null)
            {
                inputTextBox.ForeColor = Color.DarkGray;
                inputTextBox.Text = waterMark;
            }
			
            if (textBoxType == InputType.Password)
            {
                // Only the display is masked; Text still returns the typed characters.
                inputTextBox.PasswordChar = '●';
            }

            inputTextBox.BorderStyle = BorderStyle.None;
            inputTextBox.Font = new Font("微软雅黑", 9.75f);
            inputTextBox.Left = 2;
            inputTextBox.Top = 3;
            inputTextBox.Size = new Size(156, 20);

            inputTextBox.ImeMode = ImeMode.NoControl;
            // The handlers are hooked on the child because it covers the frame except for a margin
            // of a few pixels.
            inputTextBox.MouseEnter    += new EventHandler(OnMouseEnter);
            inputTextBox.MouseLeave    += new EventHandler(OnMouseLeave);
            inputTextBox.KeyPress      += new KeyPressEventHandler(OnKeyPress);
            inputTextBox.LostFocus     += new EventHandler(OnLostFocus);
            inputTextBox.GotFocus      += new EventHandler(OnGotFocus);

            // Adding the child to Controls draws it over the frame image.
            this.Controls.Add(inputTextBox);
            #endregion

        }

        /// <summary>
        /// 鼠标进入事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnMouseEnter(object sender, EventArgs e)
        {
            // Clears the watermark on hover, before the box gets focus, so typing starts in black
            // on an empty box.
            Image = frameBorderEffect_hover;

            if (waterMark != null && String.Equals(inputTextBox.Text, waterMark))
            {
                inputTextBox.Text = String.Empty;
                inputTextBox.ForeColor = Color.Black;
            }
        }

        /// <summary>
        /// 鼠标离开事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnMouseLeave(object sender, EventArgs e)
        {
            Image = frameBorderEffect_normal;

            // While the child has focus, the watermark is not restored, so the user keeps an empty
            // field; OnLostFocus restores it later.
            if (!inputTextBox.Focused && waterMark != null && String.Equals(inputTextBox.Text, String.Empty))
            {
                inputTextBox.ForeColor = Color.DarkGray;
                inputTextBox.Text = waterMark;
            }
        }

        /// <summary>
        /// 键盘输入事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnKeyPress(object sender, KeyPressEventArgs e)
        {
            // Normal and Password match no case, so they accept every key.
            switch (textBoxType)
            {
                case InputType.ReadOnly:
                    e.Handled = true;     //制止任何键
                    break;

                case InputType.Integer:
                    // Character code 8 is Backspace; only digits and Backspace pass, so '-', '.'
                    // and spaces are rejected.
                    if (!(char.IsDigit(e.KeyChar) || e.KeyChar == 8))
                    {
                        e.Handled = true;
                    }
                    break;
            }
        }

        /// <summary>
        /// 控件获得焦点：从键盘进入时同样清除水印
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnGotFocus(object sender, EventArgs e)
        {
            // Does the same as OnMouseEnter for focus that arrives without the mouse, such as by
            // tabbing.
            if (waterMark != null && String.Equals(inputTextBox.Text, waterMark))
            {
                inputTextBox.Text = String.Empty;
                inputTextBox.ForeColor = Color.Black;
            }
        }

        /// <summary>
        /// 控件失去焦点
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnLostFocus(object sender, EventArgs e)
        { 
            // Unlike OnMouseLeave, this does not check the pointer, so an empty box shows the
            // watermark again whenever focus leaves.
            if(waterMark != null && String.Equals(inputTextBox.Text, String.Empty))
            {
                inputTextBox.ForeColor = Color.DarkGray;
                inputTextBox.Text = waterMark;
            }
        }

        public void SetText(string text)
        {
            // Black keeps text set by code from looking like a watermark; with an empty string,
            // the watermark comes back only on a later MouseLeave or LostFocus.
            inputTextBox.ForeColor = Color.Black;
            inputTextBox.Text = text;
        }
    }
}
