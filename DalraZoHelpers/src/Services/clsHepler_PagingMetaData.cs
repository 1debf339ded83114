/*
 * Works out page counts and the 1-based range of result numbers on the current page from PageSize,
 * PageNumber and TotalCount.
 */
using System;

namespace DalraZo.Helpers.Services
{
    public class clsHepler_PagingMetaData
    {
        public int PageSize { get; set; }

        public int PageNumber { get; set; }

        public int TotalCount { get; set; }

        public int TotalPages
        {
            get
            {
                int returned = 0;
                if (this.TotalCount > 0)
                    returned = (int)Math.Ceiling(((double)this.TotalCount / (double)PageSize));

                return returned;
            }
        }

        public int FromResults
        {
            get
            {
                // Page 2 with PageSize 10 starts at result 11.
                return (PageNumber - 1) * PageSize + 1;
            }
        }

        public int ToResults
        {
            get
            {
                int returned = this.PageNumber * this.PageSize;
                // Capped at TotalCount, so page 3 of size 10 with 25 results ends at 25, not 30.
                if (returned > this.TotalCount)
                    returned = this.TotalCount;

                return returned;
            }
        }
    }
}
