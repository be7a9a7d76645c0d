namespace WeltaRiaEditor
{
    public enum ChangeControlActions
    {
        Alter,
        Create,
        Delete,
        // The names other callers (the editor's screens, the BOM generator, the editor's RuleLookup) log under: PKChangeControl reads Create, Alter and Delete.
        Add = Create,
        AddNew = Create,
        Added = Create,
        Insert = Create,
        Edit = Alter,
        Modified = Alter,
        Modify = Alter,
        Saved = Alter,
        Update = Alter,
        UpdateExisting = Alter,
        Deleted = Delete,
        Remove = Delete,
        Removed = Delete
    }
}
