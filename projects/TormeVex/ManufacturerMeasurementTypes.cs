namespace TormeVex
{
    /// <summary>The unit system a manufacturer's data is kept in, or shown in (stored as its number).</summary>
    public enum ManufacturerMeasurementTypes
    {
        Undefined = 0,
        // The inch backend under the versions' names: CallOldParadigm's default backend (it crosses to the configurator as its number,
        // which the data access falls back to and the C# drawing logic compares with Imperial), WeltaRia.Data's remote and the editor's default of the
        // stored MeasurementType (WeltaRia.Data's local default is Imperial); the PK test harness takes backend 1 as inches. Imperial stands
        // last of them, so Mono prints the value as Imperial.
        ImperialVeronaType = 1,
        United_States_Inches = 1,
        InchModeStandard = 1,
        Imperial = 1,
        Metric = 2,
        English = 5,
        EnglishFraction = 7,
        Fraction,
    }
}
