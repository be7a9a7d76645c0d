using System;
using TormeVex;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Returned by lock requests. When the request fails, the user and date fields can describe the
    /// existing holder instead of the requester.
    /// </summary>
    public class LockResult
    {        
        /// <summary>
        /// Whether or not a lock request succeeded
        /// </summary>
        public bool Succeeded { get; set; }
        /// <summary>
        /// The id of the lock
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// The type (enum value) of the lock
        /// </summary>
        public LockTypes Type { get; set; }
        /// <summary>
        /// Returns the localized name for the corresponding LockTypes enum value
        /// </summary>
        public string TypeText { get { return EnumUIStaticLibrary.GetLocalizedName(this.Type, Strings.ResourceManager); } }
        /// <summary>
        /// The userid (guid) associated with this lock request
        /// </summary>
        public Guid UserID { get; set; }
        /// <summary>
        /// The corresponding username for this lock request
        /// </summary>
        public string UserName { get; set; }
        /// <summary>
        /// When was this lock requested
        /// </summary>
        public DateTime AcquiredDate { get; set; }
        /// <summary>
        /// Whether or not this lock request succeeded on behalf of another
        /// user
        /// </summary>
        public bool UserSpecific { get; set; }
        /// <summary>
        /// An unhandled error that occurred during the lock process        
        /// </summary>
        public Exception UnhandledError { get; set; }       

        /// <summary>
        /// Defaults to a failed result with ID -1, an empty user, and the current local time.
        /// </summary>
        public LockResult()
              : this(false, -1, LockTypes.BeginConfiguration, Guid.Empty, string.Empty, DateTime.Now)
        {

        }

        public LockResult(bool bSucceeded, int iID, LockTypes eType, Guid gUserID, string sUserName, DateTime dtAcquiredDate)
        {
            // UserSpecific is not a constructor parameter, so every result starts as true until a
            // caller changes it.
            this.UserSpecific = true;

            this.Succeeded = bSucceeded;
            this.ID = iID;
            this.Type = eType;
            this.UserID = gUserID;
            this.UserName = sUserName;
            this.AcquiredDate = dtAcquiredDate;
        }
    }
}
