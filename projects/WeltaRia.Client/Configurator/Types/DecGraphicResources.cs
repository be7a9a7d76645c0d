namespace WeltaRia.DECGraphic
{
    /// <summary>The graphic DEC's texts the configurator reads.</summary>
    public static class DecGraphicResources
    {
        public static class Strings
        {
            /// <summary>The description a special order line is given.</summary>
            public const string SpecialDescription = "Special Order";
        }
    }
}
