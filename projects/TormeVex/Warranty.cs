using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Warranty
    {
        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void SetData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public Guid ID { get; set; }
        /// <summary>The warranty's number, as a client's warranties (ClientData.WarrantyIDs) name it (ZALDETIA.AdministrativeUI's client form).</summary>
        public int WarrantyID { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }

        public bool ForAllClients { get; set; }
        public bool Deleted { get; set; }

    }
}
