/*
 * Builds a clsControllerLayout from three parts, each converted on its own: house status,
 * controller info and the top menu. Each sub-converter handles null input itself, so a layout with
 * a missing part still gets a default object for it. Before the layout is built, the menu's
 * DynamicListsTable is replaced by an empty table with ListName, Key and Value columns.
 */
using System.Data;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class ControllerLayoutInterfaceConverter : BaseConverter<ControllerLayout, clsControllerLayout>{

        public override clsControllerLayout Convert(ControllerLayout entityFrom) {
            if(entityFrom == null)
                return new clsControllerLayout();


            clsHouseStatus houseStatus = new HouseStatusInterfaceConverter().Convert(entityFrom.HouseStatus);
            // ControllerInfo carries its own TheMenu, which is converted separately from Menu
            // below, so the two resulting clsMenuItem trees are distinct objects.
            clsControllerInfo info = new ControllerInfoInterfaceConverter().Convert(entityFrom.ControllerInfo);
            clsMenuItem menu = new MenuItemInterfaceConverter().Convert(entityFrom.Menu);


            DataTable dynamicListsTable;
            dynamicListsTable = new DataTable();
            dynamicListsTable.Columns.Add(new DataColumn("ListName"));
            dynamicListsTable.Columns.Add(new DataColumn("Key"));
            dynamicListsTable.Columns.Add(new DataColumn("Value"));
            
           
            
            // This must run after the menu conversion, because MenuItemInterfaceConverter assigns
            // a table with no columns that this line overwrites.
            menu.DynamicListsTable=dynamicListsTable;
            

            return new clsControllerLayout(houseStatus, info, menu);
        }
    }
}
