using ZALDETIA.SchedulerNET;

namespace VelveRel
{
    /// <summary>
    /// Customer Specific Programming Points
    /// </summary>
    public class CalnovioProgrammingPoints : ACalnovioProgrammingPoints
    {
        /// <summary>
        /// Only delegates to the base class, so the standard login step and its success code stay
        /// unchanged.
        /// </summary>
        public override void AlternateCalnovioLoginProcess(AlternateMPLoginProcessData alternateMPLoginProcessData)
        {
            //Allow normal user success code to be set.
                base.AlternateCalnovioLoginProcess(alternateMPLoginProcessData);
          }
     }
}
