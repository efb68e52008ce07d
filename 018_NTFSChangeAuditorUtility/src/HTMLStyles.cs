namespace NTFSChangeAuditorUtility
{
    /// <summary>
    /// Holds HTML styles used to format text.
    /// </summary>
    public class HTMLStyles
    {
        const string CLS_NAME = "Utility.Equipments.HTMLStyles";
        /// <summary>
        /// Returns the HTML formatted text of Bold
        /// </summary>
        /// <param name="Text">text string can be passed</param>
        /// <returns>HTML formatted text of Bold</returns>
        public static string Bold(string Text)
        {
            // Text is inserted without HTML encoding, so any markup it contains is kept as markup
            // in the result.
            return string.Format("<B>{0}</B>", Text);
        }
        /// <summary>
        /// HTML formatted line.
        /// </summary>
        public static readonly string HorizontalHTMLLine = "<hr/><style type=\"text/css\">hr{color: black;} </style>";
    }
}
