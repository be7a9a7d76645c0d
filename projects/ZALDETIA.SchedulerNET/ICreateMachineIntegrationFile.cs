using ZALDETIA.View;
using System.Xml;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Parameter object for the newer CreateOutputFile overload.
    /// </summary>
    public class CreateOutputFileParameters
    {
        public int BatchID { get; set; }
        public int MachineID { get; set; }
        public List<string> ViewData { get; set; }
        public int ScheduleID { get; set; }
    }
    /// <summary>
    /// Contract for plug-ins that write machine files. Most properties are write-only, so the host
    /// pushes data access, configuration, paths and view settings before calling CreateOutputFile.
    /// Only OutputFilePath1 and the default file names can be read back.
    /// </summary>
    public interface ICreateMachineIntegrationFile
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
        /// This is the old interface which will also still function.
        /// </summary>
        /// <param name="WorkOrderID">The Work Order ID.</param>
        /// <param name="AssemblySequenceIDs">A CSV list of assembly sequence IDs to be included in the file.</param>
        /// <returns></returns>
        bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs);
        /// <summary>
        /// Implementers must supply both overloads, because the interface declares each one.
        /// </summary>
        bool CreateOutputFile(CreateOutputFileParameters parameters);

        #endregion

    }
}
