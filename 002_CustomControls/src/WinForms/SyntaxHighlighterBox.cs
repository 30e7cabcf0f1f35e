/*
 * A RichTextBox that recolors its text as it is edited, using the current ISyntaxHighlighter's
 * keyword groups and comment pattern. Each text change recolors either the caret's line or, after
 * a larger change such as a paste, every line. ColorLineNumber paints a line by selecting ranges
 * and setting their color, with redraw locked and the caret restored afterwards. The constructor
 * also attaches a cut, copy and paste context menu.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace CustomControls.WinForms
{
    public class SyntaxHighlighterBox : RichTextBox
    {
        /// <summary>
        /// Current highlighter, or null when the Highlighter property is None; while it is null, no
        /// coloring happens.
        /// </summary>
        protected ISyntaxHighlighter mHighlighter;
        /// <summary>
        /// Text length at the previous change, compared with the new length to decide how much to
        /// recolor.
        /// </summary>
        private int mNumChars;

        public SyntaxHighlighterBox()
        {
            InitializeComponent();
            // Tab inserts a tab character; tabs, like spaces, separate words when a line is
            // colored.
            this.AcceptsTab = true;
        }

        [DllImport("user32", EntryPoint = "SendMessageA", SetLastError = true, ExactSpelling = true, CharSet = CharSet.Ansi)]
        protected static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);

        [DllImport("user32", SetLastError = true, ExactSpelling = true, CharSet = CharSet.Ansi)]
        protected static extern int LockWindowUpdate(int hWnd);

        protected enum EditMessages
        {
            LineIndex = 0x00BB,
            LineFromChar = 0xC9,
            GetFirstVisibleLine = 0x00CE,
            CharFromPos = 0x00D7,
            PosFromChar = 0x0426
        }

        protected override void OnTextChanged(EventArgs e)
        {
            int CurrentLength = this.TextLength;

            // Empty text is skipped, but mNumChars is still updated below, so the next comparison
            // starts from zero.
            if (mHighlighter != null && this.Text != "")
            {
                // Highlight a specific line if a character is added / removed,
                // otherwise highlight all lines.

                if (Math.Abs(mNumChars - CurrentLength) > 1)
                {
                    // For example, pasting 'ab' changes the length by 2 and recolors every line,
                    // while typing one letter recolors only the caret's line.
                    for (int i = 0; i < this.Lines.Length; i++)
                    {
                        ColorLineNumber(i);
                    }
                }
                else
                {
                    ColorLineNumber(GetLineFromCharIndex(this.SelectionStart));
                }
            }

            mNumChars = CurrentLength;

            base.OnTextChanged(e);
        }

        /// <summary>
        /// Colors lines from the first visible one up to, but not including, the line number
        /// LastVisibleLine returns; when both are 0, nothing is colored.
        /// </summary>
        protected void ColorVisibleLines()
        {
            int StartPos = FirstVisibleLine();
            int EndPos = LastVisibleLine();

            if (!((StartPos == 0) && (EndPos == 0)))
            {
                while (StartPos < EndPos)
                {
                    ColorLineNumber(StartPos);
                    StartPos += 1;
                }
            }
        }

        /// <summary>
        /// Precondition: mHighlighter is not null, since the finally block reads it. Any exception
        /// while coloring is swallowed and leaves the line partly colored, while finally still
        /// restores the caret, selection and redraw lock.
        /// </summary>
        protected void ColorLineNumber(int LineIndex)
        {
            int OldPos = this.SelectionStart;

            try
            {
                int LineStart = 0;
                string[] Line;
                string TextBuffer;
                string CommentBuffer;

                LockWindowUpdate(this.Handle.ToInt32());
                LineStart = GetCharFromLineIndex(LineIndex);
                // Consecutive separators give empty words; each one still advances the offset by
                // one below, which keeps the offset aligned with the text.
                Line = this.Lines[LineIndex].Split(' ', '\t');

                // The whole line is reset to the default color first, so words that are no longer
                // keywords lose their old color.
                this.Select(LineStart, this.Lines[LineIndex].Length);
                this.SelectionColor = mHighlighter.DefaultColor;

                foreach (string word in Line)
                {
                    TextBuffer = word;
                    // Each word is tested first; only a word containing '--' triggers a second
                    // match on the text from that word's start, which stops at the newline, so in
                    // 'x--note here' the part '--note here' is colored.
                    CommentBuffer = mHighlighter.CommentPattern.Match(word).Value;

                    if (CommentBuffer.Length > 0)
                    {
                        // Get the entire comment not just the string between spaces.

                        TextBuffer = mHighlighter.CommentPattern.Match(this.Text.Substring(LineStart)).Value;

                        // Select / Color the comment.

                        this.Select(this.Text.IndexOf(TextBuffer, LineStart), TextBuffer.Length);
                        this.SelectionColor = mHighlighter.CommentColor;

                        // The rest of the line is part of the comment.

                        break;
                    }
                    else
                    {
                        // When true, the word is upper-cased before lookup, so 'from' matches
                        // 'FROM'; the text on screen is unchanged.
                        if (mHighlighter.CaseSensative)
                        {
                            TextBuffer = TextBuffer.ToUpper();
                        }

                        foreach (KeyWordSchema Schema in mHighlighter.SyntaxColors)
                        {
                            // Exact string match against the group's array, so a word with
                            // punctuation attached, such as 'name,', matches nothing.
                            if (Array.IndexOf(Schema.mKeyWords, TextBuffer) >= 0)
                            {
                                this.Select(LineStart, TextBuffer.Length);
                                this.SelectionColor = Schema.mColor;
                                break; // cant have two colors
                            }
                        }
                    }

                    // Moves to the next word's start by adding the word's length plus one
                    // separator: in 'SELECT  name' the words 'SELECT', '' and 'name' start at 0, 7
                    // and 8.
                    LineStart = LineStart + word.Length + 1;
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                this.SelectionStart = OldPos;
                this.SelectionLength = 0;
                // Leaves the insertion point in the default color, so the next typed characters do
                // not take on a keyword or comment color.
                this.SelectionColor = mHighlighter.DefaultColor;

                LockWindowUpdate(0);
            }
        }

        protected int GetCharFromLineIndex(int LineIndex)
        {
            return SendMessage(this.Handle, (int)EditMessages.LineIndex, LineIndex, 0);
        }

        protected int FirstVisibleLine()
        {
            return SendMessage(this.Handle, (int)EditMessages.GetFirstVisibleLine, 0, 0);
        }

        protected int LastVisibleLine()
        {
            int LastLine = FirstVisibleLine() + (this.Height / this.Font.Height);

            // Clamped to the line count, so with 25 lines the example gives 25; a result of 0 also
            // falls back to the line count.
            if ((LastLine > this.Lines.Length) || (LastLine == 0))
            {
                LastLine = this.Lines.Length;
            }

            return LastLine;
        }

        #region Public API

        [Description("Sets the highlighting schema to use.")]
        public Highlighters.Types Highlighter
        {
            get
            {
                return Highlighters.GetHighlighterFromType(mHighlighter);
            }
            set
            {
                // Each assignment builds a new instance, so colors or CaseSensative changed on the
                // old one are lost; set CaseSensative after this property. Existing text is not
                // recolored here.
                mHighlighter = Highlighters.GetHighlighterFromType(value);

                if (mHighlighter != null)
                {
                    this.ForeColor = mHighlighter.DefaultColor;
                }
            }
        }

        [Description("Gets\\Sets wether or not to convert key words to upper case.")]
        public bool CaseSensative
        {
            get
            {
                // Without a highlighter, reads return false and writes are ignored.
                if (mHighlighter == null)
                {
                    return false;
                }

                return mHighlighter.CaseSensative;
            }
            set
            {
                if (mHighlighter != null)
                {
                    mHighlighter.CaseSensative = value;
                }
            }
        }

        #endregion

        #region Events

        #region Windows Forms Designer

        internal virtual ContextMenu cmuText
        {
            get
            {
                return _cmuText;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _cmuText = value;
            }
        }
        private ContextMenu _cmuText;

        /// <summary>
        /// Like mniCopy and mniPaste, the setter detaches the click handler from the previous item
        /// before attaching it to the new one, so a replaced item no longer triggers it.
        /// </summary>
        internal virtual MenuItem mniCut
        {
            get
            {
                return _mniCut;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler evEvent = mniCut_Click;
                if (_mniCut != null)
                {
                    _mniCut.Click -= evEvent;
                }
                _mniCut = value;
                if (_mniCut != null)
                {
                    _mniCut.Click += evEvent;
                }
            }
        }
        private MenuItem _mniCut;

        internal virtual MenuItem mniCopy
        {
            get
            {
                return _mniCopy;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler evEvent = mniCopy_Click;
                if (_mniCopy != null)
                {
                    _mniCopy.Click -= evEvent;
                }
                _mniCopy = value;
                if (_mniCopy != null)
                {
                    _mniCopy.Click += evEvent;
                }
            }
        }
        private MenuItem _mniCopy;

        internal virtual MenuItem mniPaste
        {
            get
            {
                return _mniPaste;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler evEvent = mniPaste_Click;
                if (_mniPaste != null)
                {
                    _mniPaste.Click -= evEvent;
                }
                _mniPaste = value;
                if (_mniPaste != null)
                {
                    _mniPaste.Click += evEvent;
                }
            }
        }
        private MenuItem _mniPaste;

        private void InitializeComponent()
        {
            this.cmuText = new ContextMenu();
            this.mniCut = new MenuItem("&Cut");
            this.mniCopy = new MenuItem("&Copy");
            this.mniPaste = new MenuItem("&Paste");
            this.cmuText.MenuItems.AddRange(new MenuItem[] { mniCut, mniCopy, mniPaste });

            // Attach the context menu.
            this.ContextMenu = cmuText;
        }

        #endregion

        #region Context menu events

        private void mniCut_Click(object sender, EventArgs e)
        {
            this.Cut();
        }

        private void mniCopy_Click(object sender, EventArgs e)
        {
            this.Copy();
        }

        /// <summary>
        /// Pasting goes through OnTextChanged like typing, so pasting more than one character
        /// recolors every line.
        /// </summary>
        private void mniPaste_Click(object sender, EventArgs e)
        {
            this.Paste();
        }

        #endregion

        #endregion
    }
}
