namespace TormeVex
{
    public class TrainingLink
    {
    }
}
