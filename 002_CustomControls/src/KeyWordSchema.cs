/*
 * Pairs one color with a list of keywords; the box gives that color to any whole word found in the
 * list.
 */
using System.Drawing;

namespace CustomControls
{
    public class KeyWordSchema
    {
        /// <summary>
        /// The fields are public and read directly by the box, while the properties read and write
        /// these same fields.
        /// </summary>
        public Color mColor;
        public string[] mKeyWords;

        public KeyWordSchema(Color color, string[] keyWords)
        {
            Color = color;
            KeyWords = keyWords;
        }

        public Color Color
        {
            get
            {
                return mColor;
            }
            set
            {
                mColor = value;
            }
        }

        public string[] KeyWords
        {
            get
            {
                return mKeyWords;
            }
            set
            {
                mKeyWords = value;
            }
        }
    }
}
