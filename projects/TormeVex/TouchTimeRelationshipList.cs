/*
 * A plain List of TouchTimeRelationship, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TouchTimeRelationshipList : List<TouchTimeRelationship>
    {
    }
}
