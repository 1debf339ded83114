using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IDataConverterService
    {
        Task<RnblData> ConvertHalToRnblTable(HalResponseTable halTable, bool isForExportData = false);

        Task<DataSet> ConvertHalToRnblDataSet(HalResponseTable halTable, bool isForExportData = false);

        DataSet ConvertEmptyTableToRnblDataSet(int menuId, string commandName);

        RnblData ConvertHalToRnblTableForFlatDashBoard(HalResponseTable halTable);
    }
}
