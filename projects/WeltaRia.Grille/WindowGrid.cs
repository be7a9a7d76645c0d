using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The units of a window set by their row and column.</summary>
    public partial class WindowGrid
    {
        private readonly Dictionary<string, AWindow> m_Windows = new Dictionary<string, AWindow>();

        private static string Key(GridPosition Position)
        {
            return Position.Row + "," + Position.Column;
        }

        public void SetWindow(GridPosition Position, AWindow Window)
        {
            m_Windows[Key(Position)] = Window;
        }

        /// <summary>The unit at that position; Nothing when the cell is empty.</summary>
        public AWindow GetWindow(GridPosition Position)
        {
            AWindow window;
            return m_Windows.TryGetValue(Key(Position), out window) ? window : null;
        }
    }
}
