/*
 * Named list of ProductTreeOverlayImageToFilePathEntity items that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ProductTreeOverlayImageToFilePathEntityList : List<ProductTreeOverlayImageToFilePathEntity>
    {
    }
}
