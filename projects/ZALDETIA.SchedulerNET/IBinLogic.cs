using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The BinLogic interface definition.
    /// </summary>
    public interface IBinLogic
    {
        /// <summary>
        /// Initialization function
        /// </summary>
        /// <param name="dataAccess">an initialized data access object</param>
        /// <param name="config">The scheduler configuration class</param>
        void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config);

        /// <summary>
        /// This function examines the ViewTags that are provided and determines
        /// how the bins are to be hung and processed from the aspect of Chem-Fell,
        /// wash pit, pickle, phosphate dip, etc. 
        /// </summary>
        /// <param name="viewItems">The list of ViewTags that are to be processed</param>
        /// <returns>True if successful.</returns>
        bool CreateBins(List<IViewTag> viewItems);

        /// <summary>
        /// This function examines the ViewTags that are provided and determines
        /// how the bins are to be hung and processed from the aspect of Chem-Fell,
        /// wash pit, pickle, phosphate dip, etc. 
        /// </summary>
        /// <param name="viewItems">The list of ViewTags that are to be processed</param>
        /// <returns>True if successful.</returns>
        bool CreateBinsPMS(List<AssemblySequence> viewItems);

        /// <summary>
        /// This function examines the ViewTags that are provided and determines
        /// how the bins are to be hung and processed from the aspect of Chem-Fell,
        /// wash pit, pickle, phosphate dip, etc.  This is called from the harmony
        /// object model.  Generally we run this function after actual views have
        /// been created
        /// </summary>
        /// <param name="batchID">The batch whose items are to be processed</param>
        /// <returns>True if successful.</returns>
        bool CreateBinsBackground(string batchID);

        /// <summary>
        /// Allow calling from the DB to create bins accordingly
        /// </summary>
        void Initialize(string calnovioConnection, int binsPerCart, int startingBinNumber, int startingCartNumber, BaseDataAccess oDataAccess);
    }
}
