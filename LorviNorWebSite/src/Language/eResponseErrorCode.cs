namespace LorviNor.Language
{
    // Error codes that the services hand to clsHelper_ServiceResponse.Factory.CreateExceptionResponse.
    public static class eResponseErrorCode
    {
        public const int UnkownException = 0;
    }
}
