/*
 * A list of Favorite entries that adds no members.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Favorites : List<Favorite>
    {
    }
}
