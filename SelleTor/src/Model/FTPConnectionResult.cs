namespace SelleTor.Model
{
    public class FTPConnectionResult
    {
        public bool Success { get; set; }
        public FTPErrorTypeEnum ErrorType { get; set; }
        public FTPErrorMessageEnum ErrorMessage { get; set; }
        public string ExceptionMessage { get; set; }
    }

#if REPEAT_OF_DELIVERY_TYPE // a repeat of FTPErrorTypeEnum in Delivery_type.cs, the fuller copy
    public enum FTPErrorTypeEnum
    {
        None,
        WebException,
        Exception
    }
#endif
}
