using System;
using WeltaRiaEditor.Data;
using TormeVex;
using WeltaRiaEditor.UIBusinessLogic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The lock object is used by Lock(s) controller to manage the list of Locks
    /// i.e. to manage the locks associated with a user editing something in the 
    /// ZalnoTix
    /// </summary>
    public class Lock
    {
        private int m_iID;

        #region Properties

        public int ID
        {
            get { return m_iID; }
            // Changing the ID pushes the new value into every LockToRecord's LockID, keeping them
            // matched to their owning lock. Setting the same value does nothing.
            set
            {
                if (!m_iID.Equals(value))
                {
                    m_iID = value;
                    if (LockToRecords != null)
                        LockToRecords.UpdateLockID(m_iID); // update the LockID FK in all LockToRecord objects
                }
            }
        }
        public LockTypes Type { get; set; }       
        public Guid UserID { get; set; }
        public string UserName { get; set; }        
        public DateTime AcquiredDate { get; set; }   
        public LockToRecordList LockToRecords { get; set; }   
        public bool UserSpecific { get; set; }      
        public int RuleListID { get; set; }
        #endregion
        /// <summary>
        /// Creates a new Lock obj w/ a null LockToRecords list initialized 
        /// </summary>
        public Lock()
            : this(-1, LockTypes.BeginConfiguration, Guid.Empty, string.Empty, DateTime.Now, null)
        {            
        }

        /// <summary>
        /// Creates a new Lock obj 
        /// </summary>
        /// <param name="iID"></param>
        /// <param name="eType"></param>
        /// <param name="gUserID"></param>
        /// <param name="sUserName"></param>
        /// <param name="dtAcquiredDate"></param>
        /// <param name="oLockToRecords"></param>
        private Lock(int iID, LockTypes eType, Guid gUserID, string sUserName, DateTime dtAcquiredDate, LockToRecordList oLockToRecords)
        {
            this.AcquiredDate = dtAcquiredDate;
            // LockToRecords is still null at this point, so setting the ID does not reach any
            // records. Records added later keep their own LockID until the ID changes.
            this.ID = iID;
            this.LockToRecords = oLockToRecords;
            this.Type = eType;
            this.UserID = gUserID;
            this.UserName = sUserName;
            this.RuleListID = -1;
            this.UserSpecific = true; // default is for the locks to be user specific
        }

        /// <summary>
        /// Attempt to acquire the lock, including all records within the LockToRecords list.
        /// </summary>
        /// <param name="dataAccess"></param>        
        /// <returns></returns>
        public LockResult TryAcquireLock(IEditorDataAccess dataAccess)
        {
            // The data access layer is called without a null check, so a null dataAccess throws
            // here. ReleaseLock instead returns false.
            LockResult result = dataAccess.AddLock(this);
            
            if (result.Succeeded)
                this.ID = result.ID;

            return result;
        }

        /// <summary>
        /// Release the locks for current user for configuration online for this rulelist
        /// </summary>
        /// <param name="dataAccess"></param>
        /// <returns></returns>
        public bool ReleaseLock(IEditorDataAccess dataAccess)
        {
            if (dataAccess == null) 
                return false;

            return dataAccess.RemoveLock(this);
        }
    }
}
