/*
 * A rapid response type: its numeric ID and its name.
 */
namespace TormeVex
{
    public class RapidResponseType
    {
        public int ID { get; set; }
        public string Name { get; set; }
    }
}
