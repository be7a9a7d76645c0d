/*
 * Describes a client's delivery zone as a data contract with an effective period, cutoff time,
 * recurrence and one flag per weekday from Monday to Friday. Its methods turn the weekday flags
 * into the first delivery weekday or a short string of day letters. A static helper formats a list
 * of delivery dates as a single date or a first-to-last range.
 */
using CommonLibrary;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PrineDex
{
    /// <summary>
    /// The contract namespace and the member names, including the spelling Reccurrence, are part of
    /// the serialized form, so renaming them changes what is written and read.
    /// </summary>
    [DataContract(Namespace = "http://vendor.example/types")]
    public class ClientDeliveryZone
    {
        [DataMember]
        public Guid ZoneID { get; set; }

        [DataMember]
        public String ClientIntegrationID { get; set; }

        [DataMember]
        public DateTime EffectiveStartDate { get; set; }

        [DataMember]
        public DateTime EffectiveEndDate { get; set; }

        [DataMember]
        public RecurrenceType Reccurrence { get; set; }

        [DataMember]
        public TimeSpan CutoffTime { get; set; }

        [DataMember]
        public Boolean AlertUser { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public bool Monday { get; set; }

        [DataMember]
        public bool Tuesday { get; set; }

        [DataMember]
        public bool Wednesday { get; set; }

        [DataMember]
        public bool Thursday { get; set; }

        [DataMember]
        public bool Friday { get; set; }

        /// <summary>
        /// It checks Monday through Friday in order and returns the first flag that is set;
        /// Saturday is the result when no flag is set.
        /// </summary>
        public DayOfWeek GetFirstDeliveryDayOfWeek()
        {
            if (Monday)
            {
                return DayOfWeek.Monday;
            }
            else if (Tuesday)
            {
                return DayOfWeek.Tuesday;
            }
            else if (Wednesday)
            {
                return DayOfWeek.Wednesday;
            }
            else if (Thursday)
            {
                return DayOfWeek.Thursday;
            }
            else if (Friday)
            {
                return DayOfWeek.Friday;
            }
            else
            {
                return DayOfWeek.Saturday;
            }
        }

        //will return a concatenated string of days
        public override string ToString()
        {
            // Letters follow weekday order, with Thursday written as H: Monday, Thursday and
            // Friday give "MHF", and no flags give an empty string.
            string days = string.Empty;

            if (Monday)
            {
                days += "M";
            }
            if (Tuesday)
            {
                days += "T";
            }
            if (Wednesday)
            {
                days += "W";
            }
            if (Thursday)
            {
                days += "H";
            }
            if (Friday)
            {
                days += "F";
            }

            return days;
        }

        /// <summary>
        /// Uses the first and last items in list order, not the earliest and latest, in the current
        /// culture's short date format. One date gives that date alone, two or more give "first -
        /// last", and null or empty gives an empty string.
        /// </summary>
        public static string GetDeliveryDateRangeString(List<DateTime> deliveryDates)
        {
            string deliveryDate = string.Empty;

            if (deliveryDates != null && deliveryDates.Count > 0)
            {
                deliveryDate = deliveryDates[0].ToShortDateString();
                if (deliveryDates.Count > 1)
                {
                    deliveryDate += " - " + deliveryDates.Last().ToShortDateString();
                }
            }

            return deliveryDate;
        }
    }
}
