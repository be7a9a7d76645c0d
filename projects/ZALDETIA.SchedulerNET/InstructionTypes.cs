/*
 * Two members with implicit values 0 and 1, so reordering them changes their numbers.
 */
namespace ZALDETIA.SchedulerNET
{
    public enum InstructionTypes
    {
        GrilleDimensionH,
        GrilleDimensionW
    }
}
