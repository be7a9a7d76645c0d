using System;


namespace ZALDETIA.SchedulerNET
{
   /// <summary>
   /// This is a value type, so copies are independent. A default instance has ScheduleID 0 and
   /// DateTime.MinValue.
   /// </summary>
   public struct ScheduleDate
    {
       #region Properties

       /// <summary>
       /// Get/Set the ScheduleID
       /// </summary>
       public int ScheduleID { get; set; }

       /// <summary>
       /// Get/Set the date
       /// </summary>
       public DateTime Date { get; set; }
       #endregion


    }
}
