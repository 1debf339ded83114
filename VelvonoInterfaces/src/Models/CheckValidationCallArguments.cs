/*
 * Holds one cell edit to validate: the new Value plus its row, column and menu, together with the
 * table it came from. Fields are public and mutable, and the constructor never sets
 * TargetRoomNumber, so it stays 0 unless assigned afterward.
 */
using System;
using System.Data;

namespace Velvono.Interfaces.Models
{
    public class CheckValidationCallArguments
    {
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int MenuID;
        public object Value;
        /// <summary>
        /// Int16 caps row and column indexes at 32767.
        /// </summary>
        public Int16 RowNumber;
        public Int16 ColumnNumber;
        public DataSet OriginTableData;
        public int ClientLanguageIndex;

        public CheckValidationCallArguments(string TokenID, int TargetHouseNumber, int MenuID, object Value, Int16 RowNumber, Int16 ColumnNumber, DataSet OriginTableData, int ClientLanguageIndex)
        {
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.MenuID = MenuID;
            this.Value = Value;
            this.RowNumber = RowNumber;
            this.ColumnNumber = ColumnNumber;
            this.OriginTableData = OriginTableData;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
