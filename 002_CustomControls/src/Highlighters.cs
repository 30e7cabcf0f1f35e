/*
 * Maps between the Types enum and highlighter objects: SQL yields a new SqlHighlighter on each
 * call and any other value yields null. The reverse overload returns SQL for a SqlHighlighter and
 * None for anything else, including null.
 */
using System;

namespace CustomControls
{
    public class Highlighters
    {
        public enum Types
        {
            None,
            SQL
        }

        public Highlighters()
        {
        }

        public static ISyntaxHighlighter GetHighlighterFromType(Types Type)
        {
            switch (Type)
            {
                case Highlighters.Types.SQL:
                    return new SqlHighlighter();
            }

            return null;
        }

        public static Types GetHighlighterFromType(ISyntaxHighlighter Type)
        {
            if (Type is SqlHighlighter)
            {
                return Types.SQL;
            }

            return Types.None;
        }
    }
}
