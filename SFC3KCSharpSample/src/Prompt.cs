/*
 * Builds a small modal window with a label, a text box, and OK and Cancel buttons, then shows it
 * and waits. It gives the typed text when OK closes it, and an empty string in every other case.
 * The form and its controls are disposed when the call returns.
 */
using System.Windows.Forms;

namespace SFC3KCSharpSample
{
    /// <summary>
    /// A small input box.
    /// </summary>
    static class Prompt
    {
        /// <summary>
        /// The text typed, or "" when cancelled.
        /// </summary>
        public static string ShowDialog(string text, string caption)
        {
            using (Form prompt = new Form())
            {
                prompt.Name = "Prompt";
                prompt.Text = caption;
                prompt.ClientSize = new System.Drawing.Size(300, 105);
                prompt.FormBorderStyle = FormBorderStyle.FixedDialog;
                prompt.StartPosition = FormStartPosition.CenterScreen;
                prompt.MinimizeBox = false;
                prompt.MaximizeBox = false;
                TextBox input = new TextBox { Left = 10, Top = 35, Width = 280 };
                Button ok = new Button { Text = "OK", Left = 130, Top = 70, DialogResult = DialogResult.OK };
                Button cancel = new Button { Text = "Cancel", Left = 215, Top = 70, DialogResult = DialogResult.Cancel };
                prompt.Controls.Add(new Label { Left = 10, Top = 10, Width = 280, Text = text });
                prompt.Controls.Add(input);
                prompt.Controls.Add(ok);
                prompt.Controls.Add(cancel);
                // Enter presses OK and Escape presses Cancel. Closing with the title bar's X also
                // gives DialogResult.Cancel, so a cancel and an OK on an empty box both return ""
                // and look the same to the caller.
                prompt.AcceptButton = ok;
                prompt.CancelButton = cancel;
                return prompt.ShowDialog() == DialogResult.OK ? input.Text : "";
            }
        }
    }
}
