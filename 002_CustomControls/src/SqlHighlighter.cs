/*
 * Supplies a ready-made SQL highlighting setup: the constructor sets default and comment colors,
 * turns on upper-casing of words before lookup, compiles a line-comment pattern and fills three
 * keyword groups, each with its own color. SyntaxHighlighterBox reads these through the interface
 * each time it recolors a line, so later changes to the colors, flag or keyword list take effect
 * on the next recolor. Keyword lookup in the box is an exact match on a whole word split at spaces
 * and tabs, so every keyword is stored in upper case and matches only when it stands alone.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;

namespace CustomControls
{
    /// <summary>
    /// Members are protected fields behind the interface properties, so a subclass can change
    /// keywords or colors in its own constructor after this one has run.
    /// </summary>
    public class SqlHighlighter : ISyntaxHighlighter
    {
        /// <summary>
        /// Color given to the text matched by mCommentPattern, from the match to the end of that
        /// line.
        /// </summary>
        protected Color mComment;
        /// <summary>
        /// Color each line is reset to before keywords and comments are painted, and the box's
        /// ForeColor when this highlighter is chosen.
        /// </summary>
        protected Color mDefault;
        /// <summary>
        /// When true the box upper-cases each word before lookup, so 'select' and 'Select' both
        /// match 'SELECT'; when false only words typed in upper case match.
        /// </summary>
        protected bool mCaseSensative;
        /// <summary>
        /// Keyword groups in the order the box checks them; a word takes the color of the first
        /// group that contains it.
        /// </summary>
        protected List<KeyWordSchema> mSyntax;
        /// <summary>
        /// Pattern marking where a comment starts within a line.
        /// </summary>
        protected Regex mCommentPattern;

        /// <summary>
        /// Builds every member at once, so all properties are usable right after construction and
        /// none is null.
        /// </summary>
        public SqlHighlighter()
        {
            mComment = Color.Green;
            mDefault = Color.Black;
            // On by default, so lower- and mixed-case SQL is still colored.
            mCaseSensative = true;
            // Filled at the end of the constructor; if it is emptied later, the box colors no
            // keywords and only comments stand out.
            mSyntax = new List<KeyWordSchema>();
            // '.' does not match a newline, so a match runs from '--' to the end of its line only:
            // in 'SELECT 1 -- note' the match is '-- note'. It is compiled once here because the
            // box runs it on every word of every recolored line.
            mCommentPattern = new Regex("--.*", RegexOptions.Compiled);
            
            // Reserved words, painted blue below. Entries must stay upper case, because the box
            // upper-cases the looked-up word and never the list.
            string[] Reserved =
            {
                    "ADD",
                    "ALTER",
                    "AS",
                    "ASC",
                    "AUTHORIZATION",
                    "BACKUP",
                    "BEGIN",
                    "BIGINT",
                    "BINARY",
                    "BIT",
                    "BREAK",
                    "BROWSE",
                    "BULK",
                    "BY",
                    "CASCADE",
                    "CHECK",
                    "CHAR",
                    "CHECKPOINT",
                    "CLOSE",
                    "CLUSTERED",
                    "COLLATE",
                    "COLUMN",
                    "COMMIT",
                    "COMPUTE",
                    "CONCATE",
                    "CONSTRAINT",
                    "CONTAINS",
                    "CONTAINSTABLE",
                    "CONTINUE",
                    "CREATE",
                    "CURRENT",
                    "CURRENT_DATE",
                    "CURRENT_TIME",
                    "CURSOR",
                    "DATABASE",
                    "DATE",
                    "DATETIME",
                    "DBCC",
                    "DEALLOCATE",
                    "DECIMAL",
                    "DECLARE",
                    "DEFAULT",
                    "DELETE",
                    "DENY",
                    "DESC",
                    "DISK",
                    "DISTINCT",
                    "DISTRIBUTED",
                    "DOUBLE",
                    "DROP",
                    "DUMMY",
                    "DUMP",
                    "ELSE",
                    "END",
                    "ERRLVL",
                    "ESCAPE",
                    "EXCEPT",
                    "EXEC",
                    "EXECUTE",
                    "EXIT",
                    "FETCH",
                    "FILE",
                    "FILLFACTOR",
                    "FLOAT",
                    "FOR",
                    "FOREIGN",
                    "FREETEXT",
                    "FREETEXTTABLE",
                    "FROM",
                    "FULL",
                    "FUNCTION",
                    "GOTO",
                    "GRANT",
                    "GROUP",
                    "GROUPING",
                    "HAVING",
                    "HOLDLOCK",
                    "IDENTITY_INSERT",
                    "IDENTITYCOL",
                    "IF",
                    "IMAGE",
                    "INDEX",
                    "INNER",
                    "INSERT",
                    "INT",
                    "INTERSECT",
                    "INTO",
                    "IS",
                    "KEY",
                    "KILL",
                    "LINENO",
                    "LOAD",
                    "MIN",
                    "MAX",
                    "MONEY",
                    "NATIONAL",
                    "NCHAR",
                    "NO",
                    "NOLOCK",
                    "NOCHECK",
                    "NONCLUSTERED",
                    "NTEXT",
                    "NUMERIC",
                    "NVARCHAR",
                    "OF",
                    "OFF",
                    "OFFSETS",
                    "ON",
                    "OPEN",
                    "OPENDATASOURCE",
                    "OPENQUERY",
                    "OPENROWSET",
                    "OPENXML",
                    "OPTION",
                    "ORDER",
                    "OVER",
                    "PERCENT",
                    "PLAN",
                    "PRECISION",
                    "PRIMARY",
                    "PRINT",
                    "PROC",
                    "PROCEDURE",
                    "PUBLIC",
                    "RAISERROR",
                    "READ",
                    "READTEXT",
                    "REAL",
                    "RECONFIGURE",
                    "REFERENCES",
                    "REPLICATION",
                    "RESTORE",
                    "RESTRICT",
                    "RETURN",
                    "REVOKE",
                    "ROLLBACK",
                    "ROWGUIDCOL",
                    "RULE",
                    "SAVE",
                    "SCHEMA",
                    "SELECT",
                    "SET",
                    "SETUSER",
                    "SHUTDOWN",
                    "SIZE",
                    "SMALLDATETIME",
                    "SMALLINT",
                    "SMALLMONEY",
                    "SQL_VARIANT",
                    "STATISTICS",
                    "TABLE",
                    "TEXT",
                    "THEN",
                    "TIMESTAMP",
                    "TINYINT",
                    "TO",
                    "TOP",
                    "TRAN",
                    "TRANSACTION",
                    "TRIGGER",
                    "TRUNCATE",
                    "TSEQUAL",
                    "UNION",
                    "UNIQUE",
                    "UNIQUEIDENTIFIER",
                    "UPDATE",
                    "UPDATETEXT",
                    "USE",
                    "VALUES",
                    "VARBINARY",
                    "VARCHAR",
                    "VARYING",
                    "VIEW",
                    "WAITFOR",
                    "WHEN",
                    "WHERE",
                    "WHILE",
                    "WITH",
                    "WRITETEXT"
            };

            // Operators and join words, painted gray. Matching is on whole words split at spaces
            // and tabs, so in 'IS NOT NULL' both 'NOT' and 'NULL' are colored, but in 'NOT(x)'
            // nothing is.
            string[] Operators =
            {
                   "ALL",
                   "AND",
                   "ANY",
                   "BETWEEN",
                   "CROSS",
                   "EXISTS",
                   "IN",
                   "JOIN",
                   "LIKE",
                   "NOT",
                   "NULL",
                   "OR",
                   "OUTER",
                   "SOME"
               };

            // Built-in functions and @@ system values, painted magenta. A call such as 'COUNT(*)'
            // is one word to the box and does not equal 'COUNT'; only 'COUNT' standing alone, or
            // '@@ROWCOUNT' as a whole word, is colored.
            string[] Functions =
             {
                    "@@CONNECTIONS",
                    "@@CPU_BUSY",
                    "@@CURSOR_ROWS",
                    "@@DATEFIRST",
                    "@@DBTS",
                    "@@ERROR",
                    "@@FETCH_STATUS",
                    "@@IDENTITY",
                    "@@IDLE",
                    "@@IO_BUSY",
                    "@@LANGID",
                    "@@LANGUAGE",
                    "@@LOCK_TIMEOUT",
                    "@@MAX_CONNECTIONS",
                    "@@MAX_PRECISION",
                    "@@NESTLEVEL",
                    "@@OPTIONS",
                    "@@PACK_RECEIVED",
                    "@@PACK_SENT",
                    "@@PACKET_ERRORS",
                    "@@REMSERVER",
                    "@@ROWCOUNT",
                    "@@SERVERNAME",
                    "@@SERVICENAME",
                    "@@SPID",
                    "@@TEXTSIZE",
                    "@@TIMETICKS",
                    "@@TOTAL_ERRORS",
                    "@@TOTAL_READ",
                    "@@TOTAL_WRITE",
                    "@@VERSION",
                    "ABS",
                    "ACOS",
                    "APP_NAME",
                    "ASCII",
                    "ASIN",
                    "ATAN",
                    "ATN2",
                    "AVG",
                    "BINARY_CHECKSUM",
                    "CASE",
                    "CAST",
                    "CEILING",
                    "CHARINDEX",
                    "CHECKSUM",
                    "CHECKSUM_AGG",
                    "COALESCE",
                    "COL_LENGTH",
                    "COL_NAME",
                    "CONVERT",
                    "COS",
                    "COT",
                    "COUNT",
                    "COUNT_BIG",
                    "CURRENT_TIMESTAMP",
                    "CURRENT_USER",
                    "DATABASEPROPERTYEX",
                    "DATALENGTH",
                    "DATEADD",
                    "DATEDIFF",
                    "DATENAME",
                    "DATEPART",
                    "DAY",
                    "DB_ID",
                    "DB_NAME",
                    "DEGREES",
                    "DIFFERENCE",
                    "EXP",
                    "FILE_ID",
                    "FILE_NAME",
                    "FILEGROUP_ID",
                    "FILEGROUP_NAME",
                    "FILEGROUPPROPERTY",
                    "FILEPROPERTY",
                    "FLOOR",
                    "FORMATMESSAGE",
                    "GETANSINULL",
                    "GETDATE",
                    "GETUTCDATE",
                    "HOST_ID",
                    "HOST_NAME",
                    "IDENT_CURRENT",
                    "IDENT_INCR",
                    "IDENT_SEED",
                    "INDEX_COL",
                    "INDEXPROPERTY",
                    "IS_MEMBER",
                    "IS_SRVROLEMEMBER",
                    "ISDATE",
                    "ISNULL",
                    "ISNUMERIC",
                    "LEFT",
                    "LEN",
                    "LOG",
                    "LOG10",
                    "LOWER",
                    "LTRIM",
                    "MONTH",
                    "NEWID",
                    "NULLIF",
                    "OBJECT_ID",
                    "OBJECT_NAME",
                    "OBJECTPROPERTY",
                    "RIGHT",
                    "RTRIM",
                    "SESSION_USER",
                    "SUBSTRING",
                    "SUM",
                    "SYSTEM_USER",
                    "UPPER",
                    "USER"
            };

            // These three adds set the order in which the box tests the groups, and it stops at
            // the first hit, so a word listed in more than one group gets the color of the
            // earliest group.
            mSyntax.Add(new KeyWordSchema(Color.Blue, Reserved));
            mSyntax.Add(new KeyWordSchema(Color.Gray, Operators));
            mSyntax.Add(new KeyWordSchema(Color.Magenta, Functions));
        }

        /// <summary>
        /// Read by the box on each recolor, so a new value affects only lines recolored afterwards.
        /// </summary>
        public Color CommentColor
        {
            get
            {
                return mComment;
            }
            set
            {
                mComment = value;
            }
        }

        /// <summary>
        /// Copied to the box's ForeColor only when this highlighter is assigned; changing it later
        /// affects only recolored lines.
        /// </summary>
        public Color DefaultColor
        {
            get
            {
                return mDefault;
            }
            set
            {
                mDefault = value;
            }
        }

        /// <summary>
        /// Changing the flag does not recolor existing text; it applies from the next recolored
        /// line.
        /// </summary>
        public bool CaseSensative
        {
            get
            {
                return mCaseSensative;
            }
            set
            {
                mCaseSensative = value;
            }
        }

        /// <summary>
        /// Returns the live list, not a copy, so adding or removing a KeyWordSchema here changes
        /// what the box colors from the next recolor on.
        /// </summary>
        public List<KeyWordSchema> SyntaxColors
        {
            get
            {
                return mSyntax;
            }
        }

        /// <summary>
        /// Read-only; the pattern is fixed when the object is built.
        /// </summary>
        public Regex CommentPattern
        {
            get
            {
                return mCommentPattern;
            }
        }

    }
}
