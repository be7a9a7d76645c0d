using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A group of LinkToReport's based on the ScheduleLinkType.
    /// </summary>
    public class LinkToReportListGroup
    {
        #region Constructors

        public LinkToReportListGroup()
        {
            // The list starts empty rather than null; the link type defaults to Label.
            mLinkToReportList = new List<LinkToReport>();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the list of LinkToReport's for the ScheduleLinkType.
        /// </summary>
        /// <value>The LinkToReport list.</value>
        public List<LinkToReport> LinkToReportList
        {
            get { return mLinkToReportList; }
            set { mLinkToReportList = value; }
        }

        /// <summary>
        /// Gets the ScheduleLinkType.
        /// </summary>
        /// <value>The  ScheduleLinkType.</value>
        public ScheduleLinkType ScheduleLinkType
        {
            get { return mScheduleLinkType; }
            set { mScheduleLinkType = value; }
        }

        #endregion

        #region Private Fields

        private ScheduleLinkType mScheduleLinkType = ScheduleLinkType.Label;
        private List<LinkToReport> mLinkToReportList;
        #endregion
    }
}
