namespace Element.Common.Models
{
    public enum ControllerType
    {
        NONE = 0,
        ELEMENT = 47,
        SUPERGUARD = 45,
        PIGGUARD = 44,
        // a mixed controller whose rooms are separate units, and such a room unit, as the virtual table reports them
        Undefined = -1,
        SL_MIXED = 48,
        SL_ROOM_UNIT = 49
    }
}
