/*
 * Holds the current page number, page size and total row count for a paged result, with no logic
 * of its own.
 */
namespace DalraZo.Contract
{
    public class clsPagingInfo
    {
        public int CurrentPageNumber { get; set; }
        public int PageSize { get; set; }
        public int TotalRows { get; set; }
    }
}
