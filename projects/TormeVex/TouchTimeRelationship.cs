namespace TormeVex
{
    public class TouchTimeRelationship
    {
    }
}
