namespace SelleTor.Model
{
    public class FTPConnectionResult
    {
        public bool Success { get; set; }
        public FTPErrorTypeEnum ErrorType { get; set; }
        public FTPErrorMessageEnum ErrorMessage { get; set; }
        public string ExceptionMessage { get; set; }
    }

    public enum FTPErrorTypeEnum
    {
        None,
        WebException,
        Exception
    }
}
