/*
 * xUnit tests that drive the controls without a message loop. Protected On* handlers are called
 * through reflection, and visual state is checked by comparing the displayed image's top-left
 * pixel with the same pixel of the embedded resource images. Button labels are read from
 * CharmButton's private text field. The first Msgbox test shows a real modal dialog and clicks it
 * from its Shown handler; the other tests work on forms that are never shown.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using CharmCommonMethod;
using Xunit;

namespace CharmControlLibrary.Tests
{
    public class ControlTests
    {
        /// <summary>
        /// Reads the library's embedded resources by base name, so the expected pixels come from
        /// the same bitmaps the controls load.
        /// </summary>
        static readonly ResourceManager resources = new ResourceManager("CharmControlLibrary.Properties.Resources", typeof(Msgbox).Assembly);
        /// <summary>
        /// Arguments are button, click count, x, y and wheel delta; only the button differs between
        /// the two.
        /// </summary>
        static readonly MouseEventArgs left = new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0);
        static readonly MouseEventArgs right = new MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0);

        /// <summary>Calls a control's protected event method, as the window's message loop does.</summary>
        static void Raise(Control control, string method, EventArgs e)
        {
            // Looks the method up by exact parameter type, so a KeyPressEventArgs finds OnKeyPress
            // and a MouseEventArgs finds OnMouseDown/OnMouseUp. Inherited protected methods are
            // found too. If nothing matches, GetMethod returns null and Invoke throws.
            control.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance,
                null, new[] { e.GetType() }, null).Invoke(control, new object[] { e });
        }

        static Color Corner(PictureBox box)
        {
            // State checks compare only this one pixel of the displayed image.
            return ((Bitmap)box.Image).GetPixel(0, 0);
        }

        static Color Resource(string name)
        {
            return ((Bitmap)resources.GetObject(name)).GetPixel(0, 0);
        }

        static void Click(Msgbox box, string text)
        {
            // Single throws if no button, or more than one, carries that text, so this also checks
            // that the labels are distinct.
            Raise(box.Controls.OfType<CharmButton>().Single(b => ButtonText(b) == text), "OnMouseUp", left);
        }

        static string ButtonText(CharmButton button)
        {
            // Depends on CharmButton keeping a private instance field named exactly "text".
            return (string)typeof(CharmButton).GetField("text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(button);
        }

        [Fact]
        public void MsgboxShowsItsButtonsAndTellsWhichWasClicked()
        {
            Msgbox box = new Msgbox();
            box.SetAttribute("Save the file?", "Question", MessageBoxButtons.YesNo, Msgbox.MsgboxIcon.Question);
            // ShowDialog blocks, so the test acts from Shown, which fires once the dialog is
            // visible. If the click does not close the dialog, ShowDialog never returns and the
            // test hangs.
            box.Shown += (sender, e) =>
            {
                Raise(box, "OnMouseDown", left);
                Click(box, "否");
            };
            box.ShowDialog();
            Assert.Equal(FormBorderStyle.None, box.FormBorderStyle);
            // Checks both which buttons exist and their order.
            Assert.Equal(new[] { "是", "否" }, box.Controls.OfType<CharmButton>().Select(ButtonText));
            Assert.Equal(DialogResult.No, box.MsgResult);
        }

        [Fact]
        public void EachMsgboxButtonSetGivesItsResults()
        {
            // Every MessageBoxButtons set is listed with each of its button texts and the
            // DialogResult that clicking it must give.
            var sets = new (MessageBoxButtons buttons, string text, DialogResult result)[]
            {
                (MessageBoxButtons.AbortRetryIgnore, "终止", DialogResult.Abort),
                (MessageBoxButtons.AbortRetryIgnore, "重试", DialogResult.Retry),
                (MessageBoxButtons.AbortRetryIgnore, "忽略", DialogResult.Ignore),
                (MessageBoxButtons.OK, "确定", DialogResult.OK),
                (MessageBoxButtons.OKCancel, "确定", DialogResult.OK),
                (MessageBoxButtons.OKCancel, "取消", DialogResult.Cancel),
                (MessageBoxButtons.RetryCancel, "重试", DialogResult.Retry),
                (MessageBoxButtons.RetryCancel, "取消", DialogResult.Cancel),
                (MessageBoxButtons.YesNo, "是", DialogResult.Yes),
                (MessageBoxButtons.YesNo, "否", DialogResult.No),
                (MessageBoxButtons.YesNoCancel, "是", DialogResult.Yes),
                (MessageBoxButtons.YesNoCancel, "否", DialogResult.No),
                (MessageBoxButtons.YesNoCancel, "取消", DialogResult.Cancel),
            };
            foreach (var set in sets)
            {
                Msgbox box = new Msgbox();
                // The box is never shown; SetAttribute alone creates the buttons that the click
                // reaches.
                box.SetAttribute("text", "title", set.buttons, Msgbox.MsgboxIcon.Infomation);
                Click(box, set.text);
                // The message names the failing set, its button text and the result actually
                // given.
                Assert.True(set.result == box.MsgResult, set.buttons + " " + set.text + " gave " + box.MsgResult);
            }
        }

        [Fact]
        public void MsgboxHeightFollowsTheText()
        {
            Msgbox one = new Msgbox(), many = new Msgbox();
            one.SetAttribute("one line", "title", MessageBoxButtons.OK, Msgbox.MsgboxIcon.Ok);
            many.SetAttribute("one\ntwo\nthree\nfour", "title", MessageBoxButtons.OK, Msgbox.MsgboxIcon.Ok);
            // Four lines instead of one must add more than 30 pixels of height while the width
            // stays the same, and the single button must sit 35 pixels above the bottom edge.
            Assert.True(many.Height > one.Height + 30);
            Assert.Equal(one.Width, many.Width);
            Assert.Equal(many.Height - 35, many.Controls.OfType<CharmButton>().Single().Top);
        }

        [Fact]
        public void CharmButtonShowsItsStatesWithTheTextAndClicksOnLeftRelease()
        {
            CharmButton button = new CharmButton("OK", new Point(5, 6), CharmButton.ButtonType.Size_06922, Color.Red);
            int clicks = 0;
            button.Click += (sender, e) => clicks++;
            // Bounds combine the given location (5,6) with the 69×22 size chosen by Size_06922.
            Assert.Equal(new Rectangle(5, 6, 69, 22), button.Bounds);
            Assert.Equal(Resource("btn_06922_normal"), Corner(button));
            Bitmap image = (Bitmap)button.Image;
            // Scans all 1518 pixels, with i%69 as the column and i/69 as the row (i=70 → (1,1)),
            // for a strongly red one, which shows the text was drawn in Color.Red.
            Assert.Contains(Enumerable.Range(0, 69 * 22).Select(i => image.GetPixel(i % 69, i / 69)), c => c.R > 200 && c.G < 60 && c.B < 60);
            Raise(button, "OnMouseEnter", EventArgs.Empty);
            Assert.Equal(Resource("btn_06922_hover"), Corner(button));
            Raise(button, "OnMouseDown", left);
            Assert.Equal(Resource("btn_06922_down"), Corner(button));
            // A right release must neither raise Click nor be counted.
            Raise(button, "OnMouseUp", right);
            Assert.Equal(0, clicks);
            Raise(button, "OnMouseUp", left);
            Assert.Equal(1, clicks);
            // After a left release the button is back on the hover image.
            Assert.Equal(Resource("btn_06922_hover"), Corner(button));
        }

        [Fact]
        public void SysButtonShowsItsStatesAndClicksOnLeftRelease()
        {
            SysButton button = new SysButton(new Point(0, 0), SysButton.ButtonType.Close);
            int clicks = 0;
            button.Click += (sender, e) => clicks++;
            Assert.Equal(Resource("sysbtn_close_normal"), Corner(button));
            Raise(button, "OnMouseEnter", EventArgs.Empty);
            Assert.Equal(Resource("sysbtn_close_hover"), Corner(button));
            // A right press must not switch to the pressed image.
            Raise(button, "OnMouseDown", right);
            Assert.Equal(Resource("sysbtn_close_hover"), Corner(button));
            Raise(button, "OnMouseDown", left);
            Assert.Equal(Resource("sysbtn_close_down"), Corner(button));
            Raise(button, "OnMouseUp", right);
            Assert.Equal(0, clicks);
            Raise(button, "OnMouseUp", left);
            Assert.Equal(1, clicks);
            Raise(button, "OnMouseLeave", EventArgs.Empty);
            Assert.Equal(Resource("sysbtn_close_normal"), Corner(button));
        }

        [Fact]
        public void TitleLabelDrawsOverItsPieceOfTheBackgroundAndFollowsItsText()
        {
            // Marker pixels sit at the label's two positions, so the label's corner pixel shows
            // which piece of the background it copied.
            Bitmap background = new Bitmap(300, 100);
            background.SetPixel(20, 10, Color.Blue);
            background.SetPixel(60, 30, Color.Red);
            Bitmap icon = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(icon)) g.Clear(Color.Lime);
            Font font = new Font(FontFamily.GenericSansSerif, 9f);
            CharmIconLabel label = new CharmIconLabel(icon, "short", Color.Black, font, new Point(20, 10), background);
            Assert.Equal(new Point(20, 10), label.Location);
            Assert.Equal(Color.Blue.ToArgb(), Corner(label).ToArgb());
            // The icon is expected to cover pixel (10,10) of the label image.
            Assert.Equal(Color.Lime.ToArgb(), ((Bitmap)label.Image).GetPixel(10, 10).ToArgb());
            int width = label.Width;
            // A longer text must widen the label, with the image resized to match.
            label.Text = "a much longer text";
            Assert.True(label.Width > width);
            Assert.Equal(label.Size, label.Image.Size);
            label.Position = new Point(60, 30);
            Assert.Equal(new Point(60, 30), label.Location);
            Assert.Equal(Color.Red.ToArgb(), Corner(label).ToArgb());
            // "x" is shorter than "short", so the label ends up narrower than its first width.
            label.SetState(icon, "x");
            Assert.True(label.Width < width);
            // Moving the custom icon position to (20,5) must put icon pixels at (22,10).
            label.CustomIconPosition = new Point(20, 5);
            Assert.Equal(Color.Lime.ToArgb(), ((Bitmap)label.Image).GetPixel(22, 10).ToArgb());
        }

        [Fact]
        public void CheckBoxLabelTogglesOnClickAndRepaintsWhenChecked()
        {
            CharmIconLabel box = new CharmIconLabel("check", Color.Black, new Font(FontFamily.GenericSansSerif, 9f), new Point(0, 0),
                new Bitmap(200, 50), CharmIconLabel.IconType.CheckBox, CharmIconLabel.IconState.Unchecked_Normal);
            // Samples the checkbox glyph at (10,10) of the label image.
            Func<Color> icon = () => ((Bitmap)box.Image).GetPixel(10, 10);
            int clicks = 0;
            box.Click += (sender, e) => clicks++;
            Assert.Equal(Resource("checkbox_normal"), icon());
            Raise(box, "OnMouseEnter", EventArgs.Empty);
            Assert.Equal(Resource("checkbox_hightlight"), icon());
            // A left release toggles Checked and raises Click. The pointer is still over the box,
            // so the highlighted tick is shown; two releases give two clicks.
            Raise(box, "OnMouseUp", left);
            Assert.True(box.Checked);
            Assert.Equal(Resource("checkbox_tick_highlight"), icon());
            Raise(box, "OnMouseUp", left);
            Assert.False(box.Checked);
            Assert.Equal(2, clicks);
            // Setting Checked from code must also redraw, here with the normal tick image.
            box.Checked = true;
            Assert.Equal(Resource("checkbox_tick_normal"), icon());
        }

        [Fact]
        public void TextBoxShowsAndClearsItsHintAndFiltersKeys()
        {
            cTextBox box = new cTextBox(new Point(0, 0), cTextBox.InputType.Integer, "digits");
            // The wrapped TextBox is the control's first child.
            TextBox inner = (TextBox)box.Controls[0];
            Assert.Equal("digits", box.Text);
            Assert.Equal(Color.DarkGray, inner.ForeColor);
            // While empty, the hint disappears when the pointer enters and returns when it leaves.
            // Getting focus clears it for good and switches the text to black.
            Raise(inner, "OnMouseEnter", EventArgs.Empty);
            Assert.Equal("", box.Text);
            Raise(inner, "OnMouseLeave", EventArgs.Empty);
            Assert.Equal("digits", box.Text);
            Raise(inner, "OnGotFocus", EventArgs.Empty);
            Assert.Equal("", box.Text);
            Assert.Equal(Color.Black, inner.ForeColor);
            box.SetText("12");
            Assert.Equal(Color.Black, inner.ForeColor);
            // For Integer input, the digit 7 and backspace pass (Handled false), while the letter
            // a and a space are blocked.
            Assert.Equal(new[] { false, false, true, true }, "7\ba ".Select(c => Pressed(inner, c)));

            cTextBox readOnly = new cTextBox(new Point(0, 0), cTextBox.InputType.ReadOnly, "hint");
            // A read-only box shows no hint and blocks even digits. A box made with only a
            // location accepts letters.
            Assert.Equal("", readOnly.Text);
            Assert.True(Pressed((TextBox)readOnly.Controls[0], '7'));
            Assert.False(Pressed((TextBox)new cTextBox(new Point(0, 0)).Controls[0], 'a'));

            cTextBox password = new cTextBox(new Point(0, 0), cTextBox.InputType.Password, "hint");
            // Password boxes mask input with ● and show no hint.
            Assert.Equal('●', ((TextBox)password.Controls[0]).PasswordChar);
            Assert.Equal("", password.Text);

            box.MaxLength = 3;
            Assert.Equal(3, inner.MaxLength);
            // A negative MaxLength must throw.
            Assert.ThrowsAny<Exception>(() => box.MaxLength = -1);
        }

        /// <summary>Types one key into the box and tells whether it was blocked.</summary>
        static bool Pressed(TextBox inner, char key)
        {
            // Handled being true after the handler runs means the key was blocked.
            KeyPressEventArgs e = new KeyPressEventArgs(key);
            Raise(inner, "OnKeyPress", e);
            return e.Handled;
        }

        [Fact]
        public void GetPartOfImageCutsTheAreaAndLeavesWhatLiesPastTheEdgeTransparent()
        {
            Bitmap source = new Bitmap(10, 10);
            using (Graphics g = Graphics.FromImage(source)) g.Clear(Color.Red);
            source.SetPixel(5, 5, Color.Blue);
            // Traced: the window (5,5,8,6) overlaps the 10×10 source only in (5,5,5,5), which
            // lands at (0,0) in the result, so the blue pixel at (5,5) becomes part's (0,0).
            Bitmap part = ImageOperation.GetPartOfImage(source, 8, 6, 5, 5);
            Assert.Equal(new Size(8, 6), part.Size);
            Assert.Equal(Color.Blue.ToArgb(), part.GetPixel(0, 0).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), part.GetPixel(4, 4).ToArgb());
            // Part pixel (5,0) maps to source (10,5) and part pixel (0,5) maps to source (5,10);
            // both lie outside the source, so they stay transparent.
            Assert.Equal(0, part.GetPixel(5, 0).A);
            Assert.Equal(0, part.GetPixel(0, 5).A);
        }
    }
}
