namespace ResourceSchedulingClassLibrary
{
    /// <summary>The kind of an appointment or of the service a line item needs; the server stores it
    /// as its number, 0 for a generic appointment with no service behind it.</summary>
    public enum AppointmentType
    {
        Generic = 0,
        Install
    }
}
