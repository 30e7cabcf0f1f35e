/*
 * Exercises SyntaxHighlighterBox inside a shown form: each test sets or types text, then reads
 * back every character's colour as a letter string and compares it with an expected pattern. The
 * nested Box subclass exposes protected members, so tests can send a typed character through
 * WndProc and trigger visible-line recolouring directly. A fresh form and box are built for each
 * test and disposed after it, so tests share no text, highlighter or scroll state. The context
 * menu test also reads and writes the system clipboard.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using CustomControls.WinForms;
using Xunit;

namespace CustomControls.Tests
{
    public class SyntaxHighlighterBoxTests : IDisposable
    {
        /// <summary>
        /// Reaches the protected members that a subclass, or the message loop, uses.
        /// </summary>
        class Box : SyntaxHighlighterBox
        {
            /// <summary>
            /// Types one character as the message loop hands a key press (WM_CHAR) to the box.
            /// </summary>
            public void Type(char c)
            {
                // The character code travels in wParam and lParam is zero; Handle needs the
                // control's window, which the shown form provides.
                Message m = Message.Create(Handle, 0x0102, (IntPtr)c, IntPtr.Zero);
                WndProc(ref m);
            }

            public void Recolour()
            {
                ColorVisibleLines();
            }
        }

        /// <summary>
        /// Index i of Shades pairs with Letters[i], so black reads '.', blue 'B', gray 'O', magenta
        /// 'F' and green 'C'.
        /// </summary>
        static readonly Color[] Shades = { Color.Black, Color.Blue, Color.Gray, Color.Magenta, Color.Green };
        const string Letters = ".BOFC";

        readonly Form form = new Form();
        readonly Box box = new Box();

        public SyntaxHighlighterBoxTests()
        {
            box.Dock = DockStyle.Fill;
            box.Highlighter = Highlighters.Types.SQL;
            form.Controls.Add(box);
            // Showing the form creates the window handles that selection, colour reads and Type
            // rely on.
            form.Show();
        }

        public void Dispose()
        {
            form.Dispose();
        }

        /// <summary>
        /// One letter per character for its colour (Letters, in the order of Shades), then puts the
        /// caret at the end.
        /// </summary>
        string Colours()
        {
            StringBuilder colours = new StringBuilder();
            for (int i = 0; i < box.TextLength; i++)
            {
                box.Select(i, 1);
                // Colours are compared by ARGB because Color equality also compares names, so a
                // colour read back from the control could differ from a named colour of the same
                // value.
                int shade = Array.FindIndex(Shades, c => c.ToArgb() == box.SelectionColor.ToArgb());
                // Newlines are kept as they are so results can be split into lines; a colour
                // outside Shades shows as '?'.
                colours.Append(box.Text[i] == '\n' ? '\n' : shade < 0 ? '?' : Letters[shade]);
            }
            // Selecting moves the caret, so it is returned to the end, which lets a following Type
            // append text.
            box.Select(box.TextLength, 0);
            return colours.ToString();
        }

        void Click(string item)
        {
            // Matches the exact menu text, mnemonic ampersand included; First throws if no item
            // has that text.
            box.ContextMenu.MenuItems.Cast<MenuItem>().First(i => i.Text == item).PerformClick();
        }

        [Fact]
        public void Colours_sql_when_text_is_set_and_typed()
        {
            box.Text = "select a, COUNT FROM t -- x\nWHERE b AND c FRO";
            // Lower-case select reads B, COUNT F, AND O and the comment C up to the newline, while
            // the partial word FRO stays uncoloured.
            Assert.Equal("BBBBBB....FFFFF.BBBB...CCCC\nBBBBB...OOO......", Colours());

            box.Type('M');
            Assert.Equal("select a, COUNT FROM t -- x\nWHERE b AND c FROM", box.Text);
            // Typing M completes FROM, so a keyed character makes the box recolour that word.
            Assert.Equal("BBBBBB....FFFFF.BBBB...CCCC\nBBBBB...OOO...BBBB", Colours());
        }

        [Fact]
        public void Highlighter_maps_sql_and_none_both_ways()
        {
            box.Highlighter = Highlighters.Types.None;
            box.Text = "SELECT a";
            Assert.Equal(Highlighters.Types.None, box.Highlighter);
            Assert.False(box.CaseSensative);
            Assert.Equal("........", Colours());

            // Red is set first to show that choosing SQL resets the fore colour to black.
            box.ForeColor = Color.Red;
            box.Highlighter = Highlighters.Types.SQL;
            Assert.Equal(Highlighters.Types.SQL, box.Highlighter);
            Assert.Equal(Color.Black.ToArgb(), box.ForeColor.ToArgb());
            Assert.True(box.CaseSensative);
            box.Text = "SELECT b";
            Assert.Equal("BBBBBB..", Colours());
        }

        [Fact]
        public void Context_menu_cuts_copies_and_pastes()
        {
            box.Text = "x SELECT y";
            box.Select(0, 1);
            Click("&Copy");
            Assert.Equal("x", Clipboard.GetText());

            // Characters 2 to 7 are SELECT; cutting them leaves both surrounding spaces.
            box.Select(2, 6);
            Click("&Cut");
            Assert.Equal("x  y", box.Text);
            Assert.Equal("SELECT", Clipboard.GetText());

            Clipboard.SetText("FROM");
            Click("&Paste");
            Assert.Equal("x FROM y", box.Text);
            // Pasted text is coloured as well: FROM reads BBBB.
            Assert.Equal("..BBBB..", Colours());
        }

        [Fact]
        public void Visible_lines_are_recoloured_for_subclasses()
        {
            // Text is loaded without highlighting and SQL is chosen afterwards; lines outside the
            // view stay uncoloured, so only Recolour colours the rest.
            box.Highlighter = Highlighters.Types.None;
            box.Text = string.Join("\n", Enumerable.Repeat("SELECT", 60));
            box.Highlighter = Highlighters.Types.SQL;
            box.Select(box.GetFirstCharIndexFromLine(40), 0);
            box.ScrollToCaret();
            int first = box.GetLineFromCharIndex(box.GetCharIndexFromPosition(Point.Empty));
            int last = first + box.Height / box.Font.Height;
            Assert.InRange(first, 1, last - 1);
            Assert.InRange(last, first + 1, 59);

            box.Recolour();
            string[] lines = Colours().Split('\n');
            Assert.Equal("......", lines[first - 1]);
            Assert.All(lines.Skip(first).Take(last - first), line => Assert.Equal("BBBBBB", line));
            Assert.Equal("......", lines[last]);
        }

        [Fact]
        public void Comment_colours_to_the_end_of_its_own_line_only()
        {
            box.Text = "a -- SELECT\nSELECT b--c";
            // Each comment colours from its dashes to the end of its own line, even inside a word
            // as in b--c, and SELECT inside the comment reads C, not B.
            Assert.Equal("..CCCCCCCCC\nBBBBBB..CCC", Colours());
        }

        [Fact]
        public void Only_upper_case_words_match_when_not_case_sensative()
        {
            box.CaseSensative = false;
            box.Text = "select SELECT Select";
            // With the flag false, only the all-upper-case SELECT matches, unlike the first test,
            // where lower-case select matched with the flag true.
            Assert.Equal(".......BBBBBB.......", Colours());
        }

        [Fact]
        public void Words_split_on_spaces_and_tabs_only()
        {
            box.Text = "FROM, x\tFROM  FROM COUNT(*)";
            // FROM, and COUNT(*) keep their punctuation and so match nothing, while a tab and a
            // double space still separate FROM.
            Assert.Equal("........BBBB..BBBB.........", Colours());
        }
    }
}
