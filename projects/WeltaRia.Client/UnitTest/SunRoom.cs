using System.Collections.Generic;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>A sun room line: its walls, each a window group (the test harness shows the routings of each).</summary>
    public class SunRoom
    {
        public List<AWindowGroup> Walls { get; } = new List<AWindowGroup>();
    }

    public partial class SunRoomConfigurator
    {
        /// <summary>
        /// The line's room. The stand-in runs the window-and-door configurator, which reads a line as one window group, so
        /// the room has that group as its one wall.
        /// </summary>
        public SunRoom GetRoom(clsLineItemMaster line)
        {
            SunRoom room = new SunRoom();
            LoadLineItemMaster(line.GetSerialization());
            room.Walls.Add(Windowgroup);
            return room;
        }
    }
}
