namespace TormeVex
{
    public class TrainingGroup
    {
    }
}
