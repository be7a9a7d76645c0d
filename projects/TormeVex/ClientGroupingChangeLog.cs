/*
 * Records one change to a client grouping: the action, the user, the time, the old and new name,
 * type and version, the export-exclusion change, and the hierarchies and stores added or deleted.
 * It is written and read as XML through ModelData.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingChangeLog
    {
        public ClientGroupingChangeActionType ClientGroupChangeActionType { get; set; }

        /// <summary>
        /// Loads into this existing instance instead of returning a new log.
        /// </summary>
        public void LoadXml(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public string GetXml()
        {
            return ModelData.ToXml(this);
        }

        /// <summary>
        /// None of these four lists is created here, so they stay null until they are assigned or
        /// loaded.
        /// </summary>
        public ClientGroupingChangeHierarchyDetailsList AddedHierarchyDetails { get; set; }
        public ClientGroupingChangeHierarchyDetailsList DeletedHierarchyDetails { get; set; }
        public ClientGroupingChangeStoreDetailsList AddedStores { get; set; }
        public ClientGroupingChangeStoreDetailsList DeletedStores { get; set; }


        /// <summary>
        /// Old and new values are kept as text, such as the version number that
        /// ClientGroupingVersion.ToString gives.
        /// </summary>
        public string NewType { get; set; }
        public string GroupAddedBack { get; set; }
        public string NewVersion { get; set; }

        public Guid GroupID { get; set; }
        public string GroupName { get; set; }
        public ClientGroupingChangeUserDetails User { get; set; }
        public string PreviousGroupName { get; set; }
        public string OldType { get; set; }
        public ExcludeFromVendorExportChangedType ExcludeFromVendorExportChangedType { get; set; }
        public string OldVersion { get; set; }
        public int ID { get; set; }
        public DateTime ChangeDateTime { get; set; }
        public ChangeActionBy ChangedAction { get; set; }

    }
}
