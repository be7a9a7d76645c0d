using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class InsuranceCharge
    {
        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void LoadData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void FillData(System.Data.DataRow row)
        {
            ModelData.Fill(this, row);
        }

        public int ChargeID { get; set; }

    }
}
