namespace Velvono.Interfaces.Models
{
    public class GetTableCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int MenuID;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public GetTableCallback ResponseCallBack;
        public bool IsIgnoreCache;
        public bool IsForExportData;

        public GetTableCallArguments(string RequestID, string TokenID, int TargetHouseNumber, int TargetRoomNumber, int MenuID, int ClientLanguageIndex,
            GetTableCallback ResponseCallBack, bool IsIgnoreCache, bool IsForExportData = false)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.TargetRoomNumber = TargetRoomNumber;
            this.MenuID = MenuID;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallBack = ResponseCallBack;
            this.IsIgnoreCache = IsIgnoreCache;
            this.IsForExportData = IsForExportData;
        }
    }
}
