namespace ValmeVoTypes
{
    /// <summary>An answer of a global change question; each selected one makes its own rows.</summary>
    public class GlobalChangeDataAnswer : ASelectableItem
    {
        public string Name { get; set; }
    }
}
