namespace WeltaRia
{
    public partial class Mull
    {
        private object m_Shape;

        /// <summary>The shape the mull follows; Nothing for a straight mull.</summary>
        public object GetShape()
        {
            return m_Shape;
        }

        public void SetShape(object Shape)
        {
            m_Shape = Shape;
        }
    }
}
