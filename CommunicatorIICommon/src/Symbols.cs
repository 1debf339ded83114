/*
 * Names single punctuation and whitespace characters as char constants so parsing and formatting
 * code can refer to them by name; being const, their values are compiled into each caller.
 */
namespace CommunicatorIICommon {
    public static class Symbols {
        public const char Star = '*';
        public const char Dollar = '$';
        public const char Comma = ',';
        public const char Underscore = '_';
        public const char Space = ' ';
        public const char Dot = '.';
        public const char Equality = '=';
        public const char Hash = '#';
        public const char Tab = '\t';
        public const char QuotaMark = '"';
        public const char Apostrophe = '\'';
        public const char Colon = ':';
        public const char SemiColon = ';';
        public const char Plus = '+';
    }
}
