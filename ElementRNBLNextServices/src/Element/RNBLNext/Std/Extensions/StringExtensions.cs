namespace Element.RNBLNext.Std.Extensions
{
    public static class StringExtensions
    {
        /// <summary>The text after the first separator ("DashBoard_Setpoints" -> "Setpoints"), or the text itself.</summary>
        public static string AfterNarrow(this string text, string separator)
        {
            var at = text.IndexOf(separator, System.StringComparison.Ordinal);
            return at < 0 ? text : text.Substring(at + separator.Length);
        }
    }
}
