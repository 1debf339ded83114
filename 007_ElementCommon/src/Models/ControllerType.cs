namespace Element.Common.Models
{
    public enum ControllerType
    {
        NONE = 0,
        ELEMENT = 47,
        SUPERGUARD = 45,
        PIGGUARD = 44
    }
}
