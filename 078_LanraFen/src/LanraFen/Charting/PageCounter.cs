using System;

namespace LanraFen.Charting
{
    /// <summary>
    /// This is an object that keeps track of pages in a paged control. 
    /// A page control can only present NumItemsPerPage items per page
    /// </summary>
    public class PageCounter
    {
        /// <summary>
        /// Number of items that is cashed or otherwise required to be displayed by the user
        /// </summary>
        public int NumItems { get; set; }
        /// <summary>
        /// Number of items that can be visible at a time
        /// </summary>
        public int NumItemsPerPage { get; set; }
        /// <summary>
        /// Number of total pages that can be presented to the user
        /// </summary>
        public int NumPages
        {
            // Rounds up so a partial last page counts. Example: 23 items at 10 per page gives 3
            // pages. Zero per page gives 0 pages rather than dividing by zero.
            get
            {
                return NumItemsPerPage == 0 ? 0 : (int)Math.Ceiling((double)NumItems / (double)NumItemsPerPage);
            }
        }
        /// <summary>
        /// Current page being displayed
        /// </summary>
        public int CurrentPage { get; set; }
        /// <summary>
        /// The index of the first item in the curent page
        /// </summary>
        public int FirstPageItem
        {
            get
            {
                // CurrentPage is zero-based.
                return CurrentPage * NumItemsPerPage;
            }
        }
        /// <summary>
        /// The index of the last item in the curent page
        /// </summary>
        public int LastPageItem
        {
            get
            {
                // Clipped so the last page ends at the final item. Example: page 2 of 23 items at
                // 10 per page gives 20..22. With no items this is -1.
                return Math.Min(CurrentPage * NumItemsPerPage + NumItemsPerPage - 1, NumItems - 1);
            }
        }
    }
}
