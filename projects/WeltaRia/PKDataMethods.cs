namespace WeltaRia
{
    /// <summary>Where a PK object's questions, answers and dimensions come from: the brand database or data injected into the PK DLL.</summary>
    public enum PKDataMethods
    {
        GetTreeByTypeAndBrand,
        Database,
        InjectedWithDatabaseFallback,
        Injected,
        SQLDMO,
        SharedDB,
        PKDLLDataMethod,
        PKGeneratedQAMethod,
        DB,
        DLL,
        Dimensions,
        QuestionAnswer,
        Unknown,
        OldWay,
        NewGeneratedMethod,
        PKGenerated,
        FENMERO,
        DBDriven = Database,
        Disabled = FENMERO + 1,
        OLE,
        Direct,
        Messaging,
        XML,
    }
}
