namespace TormeVex
{
    public class TouchTimeData
    {
    }
}
