namespace DalraZo.Core
{
    public class PaginationData
    {
        public int numOfRowsToStartTablePaging { get; set; }
        public int TableDataPageSize { get; set; }
    }
}
