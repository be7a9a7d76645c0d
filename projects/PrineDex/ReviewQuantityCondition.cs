/*
 * Pairs a string value with an integer quantity, which start as null and 0.
 */
namespace PrineDex
{
    public class ReviewQuantityCondition
    {
        public string value { get; set; }
        public int Quantity { get; set; }
    }
}
