namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The quote or line note fields that resource scheduling appointments take.</summary>
    public enum ResourceSchedulingAppointmentNoteFields
    {
        None
    }
}
