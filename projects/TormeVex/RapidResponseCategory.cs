/*
 * A rapid response category: its numeric ID and its name.
 */
namespace TormeVex
{
    public class RapidResponseCategory
    {
        public int ID { get; set; }
        public string Name { get; set; }
    }
}
