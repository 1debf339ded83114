namespace Velvono.Interfaces.Models
{
    public class clsControllerLayout
    {
        public clsHouseStatus HouseStatus;
        public clsControllerInfo ControllerInfo;
        public clsMenuItem Menu;

        public clsControllerLayout() { }

        public clsControllerLayout(clsHouseStatus HouseStatus, clsControllerInfo ControllerInfo, clsMenuItem Menu)
        {
            this.HouseStatus = HouseStatus;
            this.ControllerInfo = ControllerInfo;
            this.Menu = Menu;
        }
    }
}
