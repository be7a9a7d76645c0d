namespace WeltaRia
{
    /// <summary>A mull between two units: a question whose answers are the mull's types, values and options.</summary>
    public class Mull : Question
    {
        public MullTypes MullType { get; set; }
    }
}
