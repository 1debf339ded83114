using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IDataConverterService
    {
        Task<RnblData> ConvertHalToRnblTable(HalResponseTable halTable, bool isForExportData = false);

        Task<DataSet> ConvertHalToRnblDataSet(HalResponseTable halTable, bool isForExportData = false);

        /// <summary>The rows of a table's "Data" grid as HAL rows (row index as Id, column as name).</summary>
        Task<HalResponseTable> ConvertRnblToHalDataSet(DataSet dataSet);

        DataSet ConvertEmptyTableToRnblDataSet(int menuId, string commandName);

        RnblData ConvertHalToRnblTableForFlatDashBoard(HalResponseTable halTable);
    }
}
