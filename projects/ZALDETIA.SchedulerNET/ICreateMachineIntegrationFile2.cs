using ZALDETIA.View;
using System.Collections.Generic;
using System.Xml;


namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Declares the same properties as ICreateMachineIntegrationFile but does not derive from it. A
    /// plug-in is used through whichever contract it implements.
    /// </summary>
    public interface ICreateMachineIntegrationFile2
    {
        #region Public Properties

        /// <summary>
        /// Sets DataAccess.
        /// </summary>
        BaseDataAccess DataAccess { set; }
        /// <summary>
        /// Sets ConfigXML.
        /// </summary>
        XmlNode ConfigXML { set; }
        /// <summary>
        /// Gets or sets OutputFilePath1.
        /// </summary>
        string OutputFilePath1 { get; set; }
        /// <summary>
        /// Sets OutputFilePath2.
        /// </summary>
        string OutputFilePath2 { set; }
        /// <summary>
        /// Gets DefaultFileName1.
        /// </summary>
        string DefaultFileName1 { get; }
        /// <summary>
        /// Gets DefaultFileName2.
        /// </summary>
        string DefaultFileName2 { get; }
        /// <summary>
        /// Sets UseView (whether view data should be used).
        /// </summary>
        bool UseView { set; }
        /// <summary>
        /// Sets CurrentViewType (currently selected view type in the
        /// Scheduler).
        /// </summary>
        ViewTypes CurrentViewType { set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// Batch-based variant that takes the orders and view data as string lists instead of a
        /// parameter object.
        /// </summary>
        bool CreateOutputFile(int BatchID, int MachineID,  List<string> BatchOrders, List<string> oViewData);


        #endregion
    }
}
