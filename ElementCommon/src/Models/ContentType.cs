/*
 * Content kinds numbered from 0; Accordion is set to 11, so value 10 names no member.
 */
namespace Element.Common.Models
{
    public enum ContentType
    {
        Header,
        SubHeader,
        Graph,
        Table,
        SetPoint,
		Tab,
        OKCancel,
        ColumnsSelection ,
        URL,
        SettingControl,
        Accordion = 11,
        ToggleSeries,
        MessageControl,
        SwitchesAndRelays,
        Edit
    }
}
