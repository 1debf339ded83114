using System.Linq;

namespace Element.Common.Models
{
	/// <summary>
	/// controller layout (hardcoded menu and others).
	/// </summary>
	public class ControllerLayout
	{
        #region Properties

        public HouseStatus HouseStatus { get; set; }

		public ControllerInfo ControllerInfo { get; set; }

		public MenuItem Menu { get; set; }

		/// <summary>The layout's tables: "name,isPredefined" items separated by ';'.</summary>
		public string Tables { get; set; }

        // set saved then rebuilding menu
        public MenuItem InitializeMenuState { get; private set; }

        /// <summary>
        /// Find a menu item by its ID.
        /// </summary>
        /// <returns>The matching menu item, or null.</returns>
        public MenuItem GetMenu(int menuId)
        {
            return this.Menu.SubMenus.Select(menu => GetMenuRecursive(menuId, menu)).FirstOrDefault(m => m != null);
        }

        public MenuItem GetMenuFromInitializedState(int menuId)
        {
            return this.InitializeMenuState.SubMenus.Select(menu => GetMenuRecursive(menuId, menu)).FirstOrDefault(m => m != null);
        }

        private MenuItem GetMenuRecursive(int menuId, MenuItem menu)
		{
			if (menu.ID == menuId)
				return menu;

			return menu.SubMenus.Select(item => GetMenuRecursive(menuId, item)).FirstOrDefault(m => m != null);
		}

        public void SaveMenuState()
        {
            this.InitializeMenuState = this.Menu.Clone();
        }

        public void SetMenuItem(MenuItem menu)
        {
            MenuItem item = this.GetMenu(menu.ID);
            item?.Copy(menu);
        }
        #endregion
    }
}
