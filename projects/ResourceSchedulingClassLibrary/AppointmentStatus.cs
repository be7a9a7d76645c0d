namespace ResourceSchedulingClassLibrary
{
    /// <summary>The state of an appointment; the server stores it as its number.</summary>
    public enum AppointmentStatus
    {
        Tentative,
        Booked,
        Completed,
        Cancelled
    }
}
