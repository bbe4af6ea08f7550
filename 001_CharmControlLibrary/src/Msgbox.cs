/*
 * Builds a borderless, always-on-top message box whose background, icon and buttons are drawn at
 * run time. The caller constructs the form, calls SetAttribute with the text, title, button set
 * and icon, and then shows it. SetAttribute picks the style's background image, and Setform slices
 * it, stretches it to fit the measured text and sets the icon and button positions. The icon is
 * then painted onto the composed image and the buttons are added. Each click handler turns the
 * clicked slot and the stored button set into a DialogResult, keeps it, and closes the form so
 * MsgResult can be read.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using CharmCommonMethod;
using CharmControlLibrary.Properties;
using System.Runtime.InteropServices;

namespace CharmControlLibrary
{
    /// <summary>
    /// Msgbox 的摘要说明。
    /// </summary>
    public class Msgbox : Form
    {
        /// <summary>
        /// ReleaseCapture and SendMessage let OnMouseDown hand a mouse drag to Windows, since the
        /// form has no title bar to drag.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern bool ReleaseCapture();  //导入API函数
        [DllImport("user32.dll")]
        private static extern bool SendMessage(IntPtr hwnd, int wMsg, int wParam, int iParam);      //导入API函数

        /// <summary>
        /// SC_MOVE + HTCAPTION adds up to 0xF012, which Windows treats as a move started from the
        /// caption, so the whole form follows the mouse.
        /// </summary>
        private const int WM_SYSCOMMAND = 0x0112;    //移动窗体
        private const int SC_MOVE = 0xF010;          //移动窗体
        private const int HTCAPTION = 0x0002;        //标题栏

        #region 枚举
        public enum DialogStyle
        {
            BlueSky,
        }

        public enum MsgboxIcon
        {
            Question,
            Error,
            Infomation,
            Ok,
            Warning
        }
        #endregion

        #region 变量
        /// <summary>
        /// This field is never assigned in the code shown, so it keeps its default of BlueSky, the
        /// enum's first value.
        /// </summary>
        private DialogStyle mystyle; //样式

        /// <summary>
        /// Setform reads this as the source image to slice, so SetAttribute must assign it before
        /// calling Setform.
        /// </summary>
        private Image BackgroundImg;  //背景图片

        private Color TitleBackColor;//背景颜色
        private Color TitleForeColor;//文本颜色

        /// <summary>
        /// Setform sets this from the text height, and SetAttribute reads it to place the 40x40
        /// icon.
        /// </summary>
        private Point IconLocation;
        private Point TopDock;
        private int TopDockHeight; // 40
        private MessageBoxButtons BtnType;

        /// <summary>
        /// These starting points are replaced in Setform by points that sit the measured text
        /// height lower.
        /// </summary>
        private Point Btn1Location = new Point(89, 85);
        private Point Btn2Location = new Point(178, 85);
        private Point Btn3Location = new Point(265, 85);

        /// <summary>
        /// This stays DialogResult.None until a click handler sets it, so closing the form any
        /// other way reports None.
        /// </summary>
        private DialogResult mydialogresult;

        //左、中、右三个按钮
        private CharmButton btnLeft;
        private CharmButton btnMiddle;
        private CharmButton btnRight;

        #endregion

        #region 窗体
        /// <summary>
        /// The constructor calls init after InitializeComponent, so the borderless style and
        /// CenterParent win over the designer's CenterScreen.
        /// </summary>
        public Msgbox()
        {
            InitializeComponent();

            TitleBackColor = Color.White;
            TitleForeColor = Color.Black;

            TopDock = new Point(80, 60);
            TopDockHeight = 40;

            init();
        }

        private void init()
        {
            TopMost = true;
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterParent;
        }
        #endregion

        #region 事件
        /// <summary>
        /// The left button is created only for AbortRetryIgnore and YesNoCancel, so these two cases
        /// cover every way it can be clicked.
        /// </summary>
        private void btnLeft_Click(object sender, System.EventArgs e)
        {
            switch (this.BtnType)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    mydialogresult = DialogResult.Abort;
                    break;
                case MessageBoxButtons.YesNoCancel:
                    mydialogresult = DialogResult.Yes;
                    break;
            }
            Close();
        }

        /// <summary>
        /// The middle slot means Retry, OK, Yes or No depending on the set, as the button captions
        /// in SetAttribute show.
        /// </summary>
        private void btnMiddle_Click(object sender, System.EventArgs e)
        {
            switch (this.BtnType)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                case MessageBoxButtons.RetryCancel:
                    mydialogresult = DialogResult.Retry;
                    break;
                case MessageBoxButtons.OKCancel:
                    mydialogresult = DialogResult.OK;
                    break;
                case MessageBoxButtons.YesNo:
                    mydialogresult = DialogResult.Yes;
                    break;
                case MessageBoxButtons.YesNoCancel:
                    mydialogresult = DialogResult.No;
                    break;
            }
            Close();
        }

        /// <summary>
        /// The right button exists for all six button sets; for OK it is the only button.
        /// </summary>
        private void btnRight_Click(object sender, System.EventArgs e)
        {
            switch (this.BtnType)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    mydialogresult = DialogResult.Ignore;
                    break;
                case MessageBoxButtons.OK:
                    mydialogresult = DialogResult.OK;
                    break;
                case MessageBoxButtons.RetryCancel:
                case MessageBoxButtons.OKCancel:
                case MessageBoxButtons.YesNoCancel:
                    mydialogresult = DialogResult.Cancel;
                    break;
                case MessageBoxButtons.YesNo:
                    mydialogresult = DialogResult.No;
                    break;
            }
            Close();
        }

        /// <summary>
        /// Pending messages are handled first, then mouse capture is released so Windows can take
        /// the drag. The move command then lets Windows move the form until the button is let go.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            Application.DoEvents();          //这句是核心算法　意思是当你的鼠标左键按下时　开启消息循环
            ReleaseCapture();                //调用ReleaseCapture()函数来释放当前窗体上的鼠标捕获　
            SendMessage(this.Handle, WM_SYSCOMMAND, SC_MOVE + HTCAPTION, 0);  //向windows窗口发送拖动无边框窗体的消息　
        }
        #endregion

        #region 操作
        public DialogResult MsgResult
        {
            get
            {
                return this.mydialogresult;
            }
        }

        /// <summary>
        /// Setform runs first because it replaces BackgroundImage and computes the positions this
        /// method uses. Calling it twice adds a second set of buttons, because controls added
        /// earlier are not removed.
        /// </summary>
        public void SetAttribute(string text, string title, MessageBoxButtons buttons, MsgboxIcon icon)
        {
            if (this.mystyle == DialogStyle.BlueSky)
            {
                BackgroundImg = Resources.msgbox_bluesky;
            }

            Setform(text, title);

            // This graphics object draws on the bitmap that Setform just built, so the icon
            // becomes part of the background.
            Graphics g = System.Drawing.Graphics.FromImage(this.BackgroundImage);
            try
            {
                Image imgIcon = null;
                switch (icon)
                {
                    case MsgboxIcon.Question:
                        imgIcon = Resources.sysmessagebox_question;
                        break;
                    case MsgboxIcon.Error:
                        imgIcon = Resources.sysmessagebox_error;
                        break;
                    case MsgboxIcon.Infomation:
                        imgIcon = Resources.sysmessagebox_info;
                        break;
                    case MsgboxIcon.Ok:
                        imgIcon = Resources.sysmessagebox_ok;
                        break;
                    case MsgboxIcon.Warning:
                        imgIcon = Resources.sysmessagebox_warning;
                        break;
                }
                // Each of the five icon values maps to an image, so imgIcon is set before it is
                // drawn.
                g.DrawImage(imgIcon, new Rectangle(this.IconLocation, new Size(40, 40)));


                //button add
                this.btnLeft = null;
                this.btnMiddle = null;
                this.btnRight = null;

                // BtnType is stored because the click handlers read it later to decide the result.
                this.BtnType = buttons;
                switch (this.BtnType)
                {
                    case MessageBoxButtons.AbortRetryIgnore:
                        btnLeft = new CharmButton("终止", Btn1Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnMiddle = new CharmButton("重试", Btn2Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnRight = new CharmButton("忽略", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                    case MessageBoxButtons.OK:
                        btnRight = new CharmButton("确定", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                    case MessageBoxButtons.OKCancel:
                        btnMiddle = new CharmButton("确定", Btn2Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnRight = new CharmButton("取消", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                    case MessageBoxButtons.RetryCancel:
                        btnMiddle = new CharmButton("重试", Btn2Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnRight = new CharmButton("取消", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                    case MessageBoxButtons.YesNo:
                        btnMiddle = new CharmButton("是", Btn2Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnRight = new CharmButton("否", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                    case MessageBoxButtons.YesNoCancel:
                        btnLeft = new CharmButton("是", Btn1Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnMiddle = new CharmButton("否", Btn2Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        btnRight = new CharmButton("取消", Btn3Location, CharmButton.ButtonType.Size_06922, Color.Black);
                        break;
                }

                if (btnLeft != null)
                {
                    this.Controls.Add(btnLeft);
                    btnLeft.Click += new CharmButton.ClickEventHandler(btnLeft_Click);
                }
                if (btnMiddle != null)
                {
                    this.Controls.Add(btnMiddle);
                    btnMiddle.Click += new CharmButton.ClickEventHandler(btnMiddle_Click);
                }
                if (btnRight != null)
                {
                    this.Controls.Add(btnRight);
                    btnRight.Click += new CharmButton.ClickEventHandler(btnRight_Click);
                }
            }
            finally
            {
                if (g != null)
                {
                    g.Dispose();
                }
            }
        }

        //内容自适应高度
        private void Setform(string TextContent, string TextTitle)
        {
            //线条
            Bitmap imgTop = CharmCommonMethod.ImageOperation.GetPartOfImage(this.BackgroundImg, this.BackgroundImg.Width, 30, 0, 0);
            // The image is cut into a 30-pixel title strip, a middle strip of Height-40 rows
            // starting at row 30, and the last 10 rows as the bottom edge. The middle can then be
            // stretched while the edges stay intact.
            Bitmap imgCenter = CharmCommonMethod.ImageOperation.GetPartOfImage(this.BackgroundImg, this.BackgroundImg.Width, this.BackgroundImg.Height - 40, 0, 30);
            Bitmap imgBottom = CharmCommonMethod.ImageOperation.GetPartOfImage(this.BackgroundImg, this.BackgroundImg.Width, 10, 0, this.BackgroundImg.Height - 10);

            using (Graphics gT = System.Drawing.Graphics.FromImage(imgTop))
            {
                gT.DrawString(TextTitle, new System.Drawing.Font("微软雅黑", 10f, FontStyle.Bold), System.Drawing.Brushes.White, new Point(8, 6));
            }

            //内容
            SizeF Tstr;
            using (Graphics gC = System.Drawing.Graphics.FromImage(imgCenter))
            {
                // The measure uses a width limit of Width-90, so long text wraps and Tstr.Height
                // grows with the number of lines.
                Tstr = gC.MeasureString(TextContent, new System.Drawing.Font("微软雅黑", 9f), imgCenter.Width - 90);
            }
            //自适应高度
            imgCenter = new Bitmap(imgCenter, new Size(imgCenter.Width, Convert.ToInt32(Tstr.Height) + 120));

            // The middle strip above was stretched to the text height plus 120. Text is placed 75
            // pixels in to clear the icon at x 27, and 30 pixels down. For example, if Tstr.Height
            // is 40, the strip is 160 high and the text is drawn at y 30 to 70 within it.
            RectangleF rectF0 = new RectangleF(75, 30, Tstr.Width, Tstr.Height);
            using (Graphics gDt = System.Drawing.Graphics.FromImage(imgCenter))
            {
                gDt.DrawRectangle(Pens.Transparent, rectF0.Left, rectF0.Top, rectF0.Width, rectF0.Height);
                gDt.DrawString(TextContent, new System.Drawing.Font("微软雅黑", 9f), System.Drawing.Brushes.Black, rectF0);
            }

            // The form height is the text height plus 120; with a 40-pixel text, the form is 160
            // high.
            Size = new Size(this.BackgroundImg.Width, Convert.ToInt32(Tstr.Height) + 120);

            // A new bitmap the size of the form replaces BackgroundImage. SetAttribute then paints
            // the icon onto this bitmap.
            this.BackgroundImage = new Bitmap(this.Width, this.Height);
            using (Graphics gB = System.Drawing.Graphics.FromImage(this.BackgroundImage))
            {
                gB.DrawImage(imgTop, new Point(0, 0));
                gB.DrawImage(imgCenter, new Point(0, 30));
                // The bottom edge starts at Tstr.Height + 110, so it covers the form's last 10
                // rows; with a text height of 40 it covers rows 150 to 160. It is drawn over the
                // overhanging end of the middle strip.
                gB.DrawImage(imgBottom, new Point(0, Convert.ToInt32(Tstr.Height) + 110));
            }

            #region 图标
            //图标位置+50
            this.IconLocation = new Point(27, Convert.ToInt32(Tstr.Height) / 2 + 50);
            #endregion

            #region button
            // The buttons sit at the text height plus 85 across three fixed columns; with a text
            // height of 40 they sit at y 125, 35 pixels above the bottom.
            this.Btn1Location = new Point(89, Convert.ToInt32(Tstr.Height) + 85);
            this.Btn2Location = new Point(178, Convert.ToInt32(Tstr.Height) + 85);
            this.Btn3Location = new Point(265, Convert.ToInt32(Tstr.Height) + 85);
            #endregion
        }

        /// <summary>
        /// Only the base form is disposed here. The bitmaps built in Setform are not released by
        /// this method.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        /// <summary>
        /// The ClientSize set here is replaced by Setform, and StartPosition is replaced by init.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // Msgbox
            // 
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "Msgbox";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            this.ResumeLayout(false);

        }
        #endregion
    }
}
