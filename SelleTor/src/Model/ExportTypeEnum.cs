/*
 * Lists the export formats, with implicit values from zero to four.
 */
namespace SelleTor.Model
{
	public enum ExportTypeEnum
	{
		MainScreenText, Excel, xml, xmlSydaNix,  json
	}
}
