/*
 * One warranty length with its date span, text status and deleted flag, loaded from a data record
 * by SetData.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WarrantyLength
    {
        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void SetData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public Guid ID { get; set; }
        /// <summary>
        /// A Guid, so it matches Warranty.ID, not Warranty's int WarrantyID.
        /// </summary>
        public Guid WarrantyID { get; set; }
        public string Length { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime StopDate { get; set; }
        public string Status { get; set; }

        public bool Deleted { get; set; }

    }
}
