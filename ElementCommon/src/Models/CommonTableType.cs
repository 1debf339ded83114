namespace Element.Common.Models
{
    public enum CommonTableType
    {
        MenuTable,
        SetPointTable,
        // the same two kinds under the names the builders and converters use: a grid of rows, or a key/value setting list
        Menu = MenuTable,
        EditGrid = MenuTable,
        Settings = SetPointTable,
        SettingControl = SetPointTable,
        Combo = SetPointTable
    }
}
