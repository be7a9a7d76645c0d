// Written from its callers (MainSchedulesControl): one page of a paged view search and the
// list of them that the schedules screen's background loader walks, each with its load status.
namespace ZALDETIA.View
{
    public class ListViewPaging
    {
        public IView IView { get; set; }
        public ListViewPagingStatus Status { get; set; }
    }

    public class ListViewPagingList : System.Collections.Generic.List<ListViewPaging> { }
}

