namespace WeltaRiaEditor
{
    public enum ChangeControlActions
    {
        Add,
        AddNew,
        Added,
        Alter,
        Create,
        Delete,
        Deleted,
        Edit,
        Insert,
        Modified,
        Modify,
        Remove,
        Removed,
        Saved,
        Update,
        UpdateExisting
    }
}
