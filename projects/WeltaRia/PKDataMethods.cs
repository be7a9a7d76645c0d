namespace WeltaRia
{
    /// <summary>Where a PK object's questions, answers and dimensions come from: the brand database or data injected into the PK DLL.</summary>
    public enum PKDataMethods
    {
        GetTreeByTypeAndBrand,
        SQLDMO,
        SharedDB,
        PKDLLDataMethod,
        PKGeneratedQAMethod,
        // WeltaRia.Data's other names of the same two methods (GetWindow: DB and DLL; GetWindowGroup and
        // GetMullWindowGroup: Dimensions and QuestionAnswer).
        DB = PKDLLDataMethod,
        DLL = PKGeneratedQAMethod,
        Dimensions = PKDLLDataMethod,
        QuestionAnswer = PKGeneratedQAMethod,
        Unknown = PKGeneratedQAMethod + 5,
        OldWay,
        NewGeneratedMethod,
        PKGenerated,
        FENMERO,
        DBDriven = Database,
        Disabled = FENMERO + 1,
        // The PK test harness's names for the values it hands on through UnitTestHelperRoutines.CreateConfigurator and
        // the configurator to the data access: its first entry reads the version's database tables, and with no entry
        // chosen the data access decides from the version's folder (DeterminePKVersionAccess).
        OLE = Unknown,
        Direct = PKDLLDataMethod,
        Messaging = Disabled + 1,
        XML,
        // The grille pieces' names (WeltaRia.Data's GetGrilleApp, GetWindowGrilleApps, GetWindowGrillePatterns) for the two
        // methods the data access chooses (DeterminePKVersionAccess): the database tables, or the data injected into the
        // PK DLL (its Injected.bin, else the object's own database set-up).
        Database = PKDLLDataMethod,
        Injected = PKGeneratedQAMethod,
        InjectedWithDatabaseFallback = PKGeneratedQAMethod,
        // The editor's global preferences generator loads the translations for the preference XML under this method (every table).
        GlobalChangesPreferences = XML + 1,
    }
}
