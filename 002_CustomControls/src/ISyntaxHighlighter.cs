/*
 * Settings a highlighting box reads: colors for comments and plain text, an upper-casing flag,
 * keyword color groups and the comment pattern.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Drawing;

namespace CustomControls
{
    public interface ISyntaxHighlighter
    {
        Color CommentColor { get; set; }
        Color DefaultColor { get; set; }
        bool CaseSensative { get; set; }
        List<KeyWordSchema> SyntaxColors { get; }
        Regex CommentPattern { get; }
    }
}
