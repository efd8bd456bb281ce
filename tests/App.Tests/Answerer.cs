using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace App.Tests
{
    /// <summary>
    /// Answers the next message boxes and prompts as a user would: a timer finds each modal form
    /// when it opens, types the input (if any) into its text box and clicks the named button.
    /// </summary>
    sealed class Answerer : System.IDisposable
    {
        private readonly Timer timer = new Timer { Interval = 50 };
        private readonly Queue<string[]> answers = new Queue<string[]>();
        private readonly HashSet<Form> answered = new HashSet<Form>();
        /// <summary>The captions of the forms answered, in order.</summary>
        public readonly List<string> Seen = new List<string>();

        /// <summary>Each answer is a button's text, optionally followed by the text to type.</summary>
        public Answerer(params string[][] answers)
        {
            foreach (string[] a in answers) this.answers.Enqueue(a);
            timer.Tick += delegate
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f.Visible && !answered.Contains(f));
                if (box == null || answers.Length == 0 || this.answers.Count == 0) return;
                string[] answer = this.answers.Dequeue();
                answered.Add(box);
                List<Control> controls = All(box).ToList();
                Seen.Add(box.Text);
                if (answer.Length > 1) controls.OfType<TextBox>().First().Text = answer[1];
                controls.OfType<Button>().First(b => b.Text.Replace("&", "") == answer[0]).PerformClick();
            };
            timer.Start();
        }

        private static IEnumerable<Control> All(Control c)
        {
            foreach (Control child in c.Controls)
            {
                yield return child;
                foreach (Control inner in All(child)) yield return inner;
            }
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }
}
