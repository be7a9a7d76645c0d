using System;
using System.Linq;
using System.Text;
using WeltaRiaEditor.UIBusinessLogic;
using TormeVex; 

namespace WeltaRiaEditor
{
    /// <summary>
    /// The LockToRecord object is used by Lock object to manage the list of LockToRecords
    /// i.e. to manage the locks associated with a specific rule list
    /// </summary>
    public class LockToRecord  
    {
        #region Properties
        /// <summary>
        /// The ID of the LockToRecord as stored in the database
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// The ID as stored in the database of the Lock object that owns this LockToRecord
        /// </summary>
        public int LockID { get; set; }
        /// <summary>
        /// The order of this LockToRecord in relation to the other components for this Lock
        /// </summary>
        public int Order { get; set; }
        /// <summary>
        /// The ID of the record that is being locked down. For rulelists would be the ID of the rule list,
        /// for a model editor lock would be the model's ID, and for report would be the report's ID
        /// </summary>
        public int RecordID { get; set; }
        /// <summary>
        /// The Guid of the record that is being locked down. For rulelists would be the ID of the rule list,
        /// for a model editor lock would be the model's ID, and for report would be the report's ID
        /// </summary>
        public System.Guid RecordGuid { get; set; }
        #endregion

        /// <summary>
        /// Creates a default LockToRecord with all values set to -1 or defaults
        /// </summary>
        public LockToRecord()
            : this(-1, -1, -1, -1, Guid.Empty)
        {            
        }
        /// <summary>
        /// Creates a default LockToRecord with default/invalid values given the iID
        /// </summary>
        /// <param name="iID"></param>
        public LockToRecord(int iID)
            : this(iID, -1, -1, -1, Guid.Empty)
        {
        }
        /// <summary>
        /// Creates a default LockToRecord with default/invalid values given the iID and iLockID
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="iLockID"></param>
        public LockToRecord(int iID, int iLockID)
            : this(iID, iLockID, -1, -1, Guid.Empty)
        {            
        }
        /// <summary>
        /// Creates a default LockToRecord with default/invalid values given the iID, iLockID, and iOrder
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="iLockID"></param>
        /// <param name="iOrder"></param>
        public LockToRecord(int iID, int iLockID, int iOrder)
            : this(iID, iLockID, iOrder, -1, Guid.Empty)
        {
        }
        /// <summary>
        /// Creates a default LockToRecord with default/invalid values given the iID, iLockID,
        /// iOrder, and the iRecordID
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="iLockID"></param>
        /// <param name="iOrder"></param>
        /// <param name="iRecordID"></param>
        public LockToRecord(int iID, int iLockID, int iOrder, int iRecordID)
            : this(iID, iLockID, iOrder, iRecordID, Guid.Empty)
        {
        }
        /// <summary>
        /// Creates a default LockToRecord with default/invalid values given the iID, iLockID, iOrder,
        /// iRecordID, and gRecordGuid
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="iLockID"></param>
        /// <param name="iOrder"></param>
        /// <param name="iRecordID"></param>
        /// <param name="gRecordGuid"></param>
        public LockToRecord(int iID, int iLockID, int iOrder, int iRecordID, System.Guid gRecordGuid)
        {
            this.ID = iID;
            this.LockID = iLockID;
            this.Order = iOrder;
            this.RecordGuid = gRecordGuid;
            this.RecordID = iRecordID;
        }
        /// <summary>
        /// Clones the existing LockToRecord
        /// </summary>
        /// <returns></returns>
        public LockToRecord Clone()
        {
            // Every field is a value type, so this copy shares nothing with the original.
            return new LockToRecord()
            {
                ID = this.ID,
                LockID = this.LockID,
                Order = this.Order,
                RecordGuid = this.RecordGuid,
                RecordID = this.RecordID
            };
        }
        /// <summary>
        /// Converts the LockToRecord into a delimited string. WARNING - this assumes that this route
        /// is being accessed via it's containing Lock class
        /// </summary>
        /// <returns></returns>
        public string DelimitatedString()
        {
            System.Text.StringBuilder sbProperties = new System.Text.StringBuilder();
            string sPropName = string.Empty;
            object oPropValue = null;
            // Any property added to this class later will also be written unless it is added to
            // the skip list below.
            foreach (System.ComponentModel.PropertyDescriptor pDesc in System.ComponentModel.TypeDescriptor.GetProperties(this))
            {
                sPropName = pDesc.Name;
                oPropValue = pDesc.GetValue(this);

                // for rulelist, we don't want these Ids to add to load
                if (sPropName == "ID" || sPropName == "LockID" || sPropName == "Order")
                    continue;
                // A separator goes before every value except the first. No escaping is done, so a
                // value containing ":" would split wrongly.
                if (sbProperties.ToString().Length > 0)
                    sbProperties.Append(":"); // delmeter
                sbProperties.Append(oPropValue.ToString());
            }

            return sbProperties.ToString();
        }
        
    }
}
