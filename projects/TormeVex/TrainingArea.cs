namespace TormeVex
{
    public class TrainingArea
    {
    }
}
