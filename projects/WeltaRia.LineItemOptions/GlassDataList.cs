/*
 * Plain list of pane rectangles that grille bars are matched against.
 */
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    public class GlassDataList : List<GlassData>
    {
    }
}
