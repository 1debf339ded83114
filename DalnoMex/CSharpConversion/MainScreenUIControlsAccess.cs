/*
 * Carries a control name, a field name on that control, and a value held as object, so value types
 * are boxed.
 */
namespace DalnoMex
{
    public struct MainScreenUIControlsAccess
    {
        public string ControlName;
        public string ControlFieldName;
        public object value;
    }
}
