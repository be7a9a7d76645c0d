namespace WeltaRia
{
    public partial class AnswerList
    {
        /// <summary>
        /// The answer at that place, or null past either end, as the ladder pattern reads it (the float
        /// form below would otherwise take an int from C#).
        /// </summary>
        public new Answer this[int index]
        {
            get { return index >= 0 && index < Count ? base[index] : null; }
            set { base[index] = value; }
        }

        /// <summary>A yes/no question's answer "True" or "False".</summary>
        public Answer this[bool BackendName]
        {
            get { return this[BackendName ? "True" : "False"]; }
        }

        /// <summary>A count question's answer named by the count ("3").</summary>
        public Answer this[float BackendName]
        {
            get { return this[BackendName.ToString(System.Globalization.CultureInfo.InvariantCulture)]; }
        }

        /// <summary>The answer of that backend name; null when there is none.</summary>
        public Answer ItemByName(string BackendName)
        {
            return this[BackendName];
        }
    }
}
