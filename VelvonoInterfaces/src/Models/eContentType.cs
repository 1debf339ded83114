/*
 * Content kinds matching the other eContentType value for value, plus Table_History at 15, right
 * after SwitchesAndRelays at 14; no member has 10.
 */
namespace Velvono.Interfaces.Models
{
    public enum eContentType
    {
        Header = 0,
        SubHeader,
        Graph,
        Table,
        SetPoint,
        Tab,
        OKCancel,
        ColumnsSelection,
        URL,
        SettingControl,
        Accordion = 11,
        ToggleSeries,
        MessageControl,
        SwitchesAndRelays,
        Table_History = 15
    }
}
