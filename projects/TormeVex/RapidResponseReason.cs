/*
 * A rapid response reason: its numeric ID and its name.
 */
namespace TormeVex
{
    public class RapidResponseReason
    {
        public int ID { get; set; }
        public string Name { get; set; }
    }
}
