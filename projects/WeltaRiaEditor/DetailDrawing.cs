/*
 * Plain holder for a detail drawing's settings, with two rules for which drawing types allow
 * saving to a line item or being primary.
 */
using System;

namespace WeltaRiaEditor
{
    public class DetailDrawing
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public bool SaveToLineItem { get; set; }

        public bool DesignPointDetail { get; set; }
        public DetailDrawingType Type { get; set; }
        public int DisplayOrder { get; set; }
        public bool PrimaryOnLineItem { get; set; }


        public static Boolean DetailDrawingTypeSupportsSavingToLineItem(DetailDrawingType DetailDrawingType)
        {
            return ((DetailDrawingType == DetailDrawingType.Drawing) || (DetailDrawingType == DetailDrawingType.Photo));
        }

        public static Boolean DetailDrawingTypeSupportsPrimaryDrawing(DetailDrawingType DetailDrawingType)
        {
            // Drawing passes both tests and Photo fails the second, so only Drawing supports a
            // primary drawing.
            return (DetailDrawingTypeSupportsSavingToLineItem(DetailDrawingType) && (DetailDrawingType == DetailDrawingType.Drawing));
        }

        public DetailDrawing()
        {

        }
    }
}
