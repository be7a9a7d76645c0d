/*
 * Declares the tag that each view row carries: string and integer identifiers, schedule dates,
 * status flags and a Component, together with deep cloning and XML serialization.
 */
using System;
using System.Xml;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.View
{
    public interface IViewTag
    {
        string Number { get; set; }
        string CommentHold { get; set; }
        bool Hold { get; set; }
        string ID { get; set; }
        int SequenceID { get; set; }
        int ItemMasterID { get; set; }
        int PurchasedPartsGroupsID { get; set; }
        int WorkOrderID { get; set; }
        DateTime LastUpdated { get; set; }
        DateTime StartDate { get; set; }
        DateTime PaperworkDate { get; set; }
        DateTime MachineDate { get; set; }
        DateTime LabelDate { get; set; }
        bool CreditHold { get; set; }
        bool Rework { get; set; }
        bool BehindSchedule { set; get; }
        bool SchedulingConflict { set; get; }
        bool StartDateAutoOverRide { get; set; }
        bool WillMissCompletionDate { set; get; }
        bool PKUpdateRequired { set; get; }
        bool RushOrder { set; get; }
        bool Checked { set; get; }
        int ShiftID { get; set; }
        int SortOrder { get; set; }
        Component Component { get; set; }

        bool PreviouslyPurchased { get; set; }
        
        /// <summary>
        /// Must deep clone the memebers.
        /// </summary>
        /// <returns></returns>
        IViewTag CloneMe();

        string GetSerialization();
        /// <summary>
        /// Takes an XmlNode rather than the string that GetSerialization returns, so a caller must
        /// parse that text into a node before loading it back.
        /// </summary>
        string LoadSerialization(XmlNode Node);
    }
}
