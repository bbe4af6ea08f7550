/*
 * Builds and runs one demo window that shows each control of the library. A gradient is painted
 * into a bitmap, which becomes the form's background and is also handed to both icon labels. A
 * close button ends the program by closing the form. Three text boxes use different input types. A
 * Msgbox button opens a modal dialog and then writes the dialog's result into the title label.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using CharmControlLibrary;

namespace CharmExample
{
    /// <summary>
    /// 示例：一个窗体上放置控件库的各个控件
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(CreateForm());
        }

        static Form CreateForm()
        {
            Form form = new Form();
            form.Text = "CharmControlLibrary";
            form.ClientSize = new Size(420, 200);
            // The size matches ClientSize (420×200), and the layout is ImageLayout.None (drawn
            // unscaled from the top-left), so pixel (x, y) of this bitmap is what the form shows
            // at (x, y). The labels take this same bitmap, and the tests show a label painting the
            // piece of it under its own position, so resizing one without the other would misalign
            // them.
            Bitmap background = new Bitmap(420, 200);
            using (Graphics g = Graphics.FromImage(background))
            using (LinearGradientBrush brush = new LinearGradientBrush(new Rectangle(0, 0, 420, 200), Color.LightSteelBlue, Color.White, 90f))
            {
                g.FillRectangle(brush, 0, 0, 420, 200);
            }
            form.BackgroundImage = background;
            form.BackgroundImageLayout = ImageLayout.None;

            SysButton close = new SysButton(new Point(375, 0), SysButton.ButtonType.Close);
            // Closing the main form makes Application.Run return, which ends Main.
            close.Click += (sender, e) => form.Close();

            // One Font instance is shared by both labels.
            Font font = new Font("微软雅黑", 9f);
            Image icon = SystemIcons.Information.ToBitmap();
            CharmIconLabel title = new CharmIconLabel(icon, "CharmIconLabel", Color.Black, font, new Point(220, 40), background);
            CharmIconLabel check = new CharmIconLabel("CheckBox", Color.Black, font, new Point(220, 80), background,
                CharmIconLabel.IconType.CheckBox, CharmIconLabel.IconState.Unchecked_Normal);

            CharmButton ask = new CharmButton("Msgbox", new Point(220, 120), CharmButton.ButtonType.Size_06922, Color.Black);
            // ShowDialog blocks until the dialog closes, so MsgResult is already set when the
            // following line reads it; the title keeps its icon and only its text changes.
            ask.Click += (sender, e) =>
            {
                Msgbox box = new Msgbox();
                box.SetAttribute("Do you like these controls?", "Msgbox", MessageBoxButtons.YesNo, Msgbox.MsgboxIcon.Question);
                box.ShowDialog(form);
                title.SetState(icon, "MsgResult: " + box.MsgResult);
            };

            form.Controls.AddRange(new Control[]
            {
                close,
                new cTextBox(new Point(20, 40), cTextBox.InputType.Normal, "Type some text"),
                new cTextBox(new Point(20, 80), cTextBox.InputType.Integer, "Digits only"),
                new cTextBox(new Point(20, 120), cTextBox.InputType.Password, null),
                title, check, ask
            });
            return form;
        }
    }
}
