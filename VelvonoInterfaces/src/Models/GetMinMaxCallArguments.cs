/*
 * Identifies one table cell, by menu, row and column within OriginTableData, whose numeric bounds
 * IRNBLEngine.GetMinMaxValue returns synchronously. Unlike CheckValidationCallArguments it carries
 * no Value, and TargetRoomNumber stays 0.
 */
using System;
using System.Data;

namespace Velvono.Interfaces.Models
{
    public class GetMinMaxCallArguments
    {
        public string TokenID;
        public int HouseNumber;
        public int TargetRoomNumber = 0;
        public int MenuID;
        /// <summary>
        /// Int16 limits row and column to 32767.
        /// </summary>
        public Int16 RowNumber;
        public Int16 ColumnNumber;
        public DataSet OriginTableData;
        public int ClientLanguageIndex;

        public GetMinMaxCallArguments(string TokenID, int HouseNumber, int MenuID, Int16 RowNumber, Int16 ColumnNumber, DataSet OriginTableData, int ClientLanguageIndex)
        {
            this.TokenID = TokenID;
            this.HouseNumber = HouseNumber;
            this.MenuID = MenuID;
            this.RowNumber = RowNumber;
            this.ColumnNumber = ColumnNumber;
            this.OriginTableData = OriginTableData;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
