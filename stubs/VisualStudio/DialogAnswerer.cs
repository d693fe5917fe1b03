using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace VisualStudio
{
    /// <summary>
    /// For runs without a person: answers every modal form (Mono's MessageBox is one too) as a person
    /// would. Prints its caption and text to standard output, then clicks the button named by the next
    /// answer given, or else its AcceptButton, or else its CancelButton, or else closes it. The same
    /// dialog coming back a third time in a row gets its CancelButton, as a person would end a loop.
    /// </summary>
    public static class DialogAnswerer
    {
        static readonly Queue<string> answers = new Queue<string>();
        static readonly HashSet<Form> answered = new HashSet<Form>();
        static Timer timer;
        static string lastPrompt;
        static int repeats;

        /// <summary>Starts answering on the calling (UI) thread; each answer is used by one dialog, in order.</summary>
        public static void Start(IEnumerable<string> buttonTexts)
        {
            foreach (var a in buttonTexts) answers.Enqueue(a);
            if (timer != null) return;
            timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => AnswerOne();
            timer.Start();
        }

        static void AnswerOne()
        {
            var form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            answered.RemoveWhere(f => f.IsDisposed || !f.Visible);
            if (form == null) return;
            if (!answered.Add(form))
            {
                Console.WriteLine("dialog \"" + form.Text + "\" stayed open: closed");
                form.Close();
                return;
            }
            var buttons = All(form).OfType<Button>().Where(b => b.Visible && b.Enabled).ToList();
            var prompt = "dialog \"" + form.Text + "\": " + string.Join(" | ", Texts(form));
            Console.WriteLine(prompt);
            repeats = prompt == lastPrompt ? repeats + 1 : 0;
            lastPrompt = prompt;
            var wanted = answers.Count > 0 ? answers.Dequeue() : null;
            var button = (IButtonControl)buttons.FirstOrDefault(b => wanted != null && Plain(b.Text).Equals(Plain(wanted), StringComparison.OrdinalIgnoreCase))
                ?? (repeats >= 2 ? form.CancelButton ?? form.AcceptButton : form.AcceptButton ?? form.CancelButton);
            Console.WriteLine("answer " + (button != null ? "\"" + Plain(((Control)button).Text) + "\"" : "close"));
            if (button != null) button.PerformClick();
            else form.Close();
        }

        static string Plain(string text) => (text ?? "").Replace("&", "").Trim();

        static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>What the form says: the texts of its labels and text boxes, or the message a message box paints.</summary>
        static IEnumerable<string> Texts(Form form)
        {
            var texts = All(form).Where(c => c.Visible && (c is Label || c is TextBoxBase) && !string.IsNullOrWhiteSpace(c.Text))
                .Select(c => c.Text.Trim().Replace("\r", "").Replace("\n", " / ")).ToList();
            if (texts.Count == 0)
                for (var t = form.GetType(); t != typeof(Form) && t != null; t = t.BaseType)
                    texts.AddRange(t.GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly)
                        .Where(f => f.FieldType == typeof(string)).Select(f => (string)f.GetValue(form)).Where(s => !string.IsNullOrWhiteSpace(s)));
            return texts;
        }
    }
}
