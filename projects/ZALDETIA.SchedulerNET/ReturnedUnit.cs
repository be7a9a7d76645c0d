using System;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A returned unit received back (no given file holds it): the line item it belongs to,
    /// when it was received, why it came back and a comment.</summary>
    public class ReturnedUnit
    {
        public int ReturnedUnitID { get; set; }
        public Guid LineItemID { get; set; }
        public DateTime ReceivedDate { get; set; }
        public string Reason { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;

        public ReturnedUnit Clone()
        {
            return (ReturnedUnit)MemberwiseClone();
        }
    }

    /// <summary>What a returned unit is saved with.</summary>
    public enum ReturnedUnitSaveAction
    {
        WorkOrder = 0,
    }

    /// <summary>Where UpdateAllLocation moves a work order: its own location.</summary>
    public enum WODestinationsEnum : byte
    {
        WhereIAm = LocationType.Location,
    }
}
