/*
 * Opens one form filled edge to edge by a SyntaxHighlighterBox that highlights SQL, then runs the
 * message loop until the form is closed.
 */
using System;
using System.Windows.Forms;
using CustomControls;
using CustomControls.WinForms;

namespace SyntaxHighlighterExample
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Form form = new Form();
            form.Text = "SyntaxHighlighterBox";
            form.Controls.Add(new SyntaxHighlighterBox { Dock = DockStyle.Fill, Highlighter = Highlighters.Types.SQL });
            Application.Run(form);
        }
    }
}
