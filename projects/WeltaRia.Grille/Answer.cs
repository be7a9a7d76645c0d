using System;

namespace WeltaRia
{
    public class Answer
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public string HelpImage { get; set; }
        public string StringValue { get; set; }
        public bool Visible { get; set; } = true;
        public Guid ID { get; set; }
        public float FloatValue { get; set; }

        /// <summary>A copy of this answer that can be changed on its own.</summary>
        public object Clone()
        {
            return MemberwiseClone();
        }

        public override string ToString()
        {
            return StringValue;
        }
    }
}
