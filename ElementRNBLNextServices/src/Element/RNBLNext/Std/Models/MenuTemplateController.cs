using Element.Common.Models;

namespace Element.RNBLNext.Std.Models
{
    /// <summary>
    /// The menu the user has open: the table the engine last served to the client
    /// (the screen that shows it is the web site's; the background scan only needs to know which it is).
    /// </summary>
    public static class MenuTemplateController
    {
        public static string TableName { get; private set; } = "";

        public static string SelectedMenuItemCommandName => TableName;

        public static SubMenu CurrnetSubMenu { get; } = new SubMenu();

        public static void Show(string tableName, HalResponseTable table)
        {
            TableName = tableName ?? "";
            // the page's model: the table shown and the frame (room) it shows, "{table}_FrameNum"
            CurrnetSubMenu.Model.Table = table?.Clone() ?? new HalResponseTable();
            CurrnetSubMenu.Model.Table.Rows.Add(new HalDataItem(0, TableName + "_FrameNum", CurrnetSubMenu.Model.Table.RoomNumber.ToString(), null, null, null, 0));
        }

        public class SubMenu
        {
            public SubMenuModel Model { get; } = new SubMenuModel();
        }

        public class SubMenuModel
        {
            public HalResponseTable Table { get; set; } = new HalResponseTable();
        }
    }
}
