/*
 * Writes a Favorite's fields to a SerializationWriter and reads them back from a
 * SerializationReader in one fixed order. The reader matches values by position, not by name, so
 * any field added, removed or moved must be changed in both methods at the same place. The line
 * item travels as its own serialization string, or as null when the favorite has none.
 */
using WeltaRia.WebCommon;

namespace TormeVex
{
    public partial class Favorite
    {
        /// <summary>Writes the favorite into a session's saved state; its line as the line's text.</summary>
        public void GetBinarySerialization(SerializationWriter writer)
        {
            // The enum goes out as its int value, and LoadBinarySerialization casts it back.
            writer.WriteOptimized((int)UserAction);
            writer.WriteOptimized(FavoriteID);
            writer.Write(UserID);
            writer.Write(ClientID);
            // Each value written with WriteOptimized must be read with ReadOptimizedInt32, and
            // each plain Write with the matching plain Read, or the stream goes out of step.
            writer.WriteOptimized(BrandID);
            writer.Write(Description);
            writer.Write(LastUpdatedDate);
            writer.Write(Name);
            writer.Write(UnitConfigHashCode);
            writer.WriteOptimized(UnitConfigHashCheckDigit);
            writer.Write(UnitDrawingHashCode);
            writer.WriteOptimized(UnitDrawingHashCheckDigit);
            // A favorite without a line writes null here, and the reader tests for that null.
            writer.Write(LineItemMaster == null ? null : LineItemMaster.GetSerialization());
            writer.Write(ClientName);
        }

        /// <summary>Reads back what GetBinarySerialization wrote.</summary>
        public void LoadBinarySerialization(SerializationReader reader)
        {
            UserAction = (FavoriteActions)reader.ReadOptimizedInt32();
            FavoriteID = reader.ReadOptimizedInt32();
            UserID = reader.ReadGuid();
            ClientID = reader.ReadGuid();
            BrandID = reader.ReadOptimizedInt32();
            Description = reader.ReadString();
            LastUpdatedDate = reader.ReadDateTime();
            Name = reader.ReadString();
            UnitConfigHashCode = reader.ReadString();
            UnitConfigHashCheckDigit = reader.ReadOptimizedInt32();
            UnitDrawingHashCode = reader.ReadString();
            UnitDrawingHashCheckDigit = reader.ReadOptimizedInt32();
            // When this string is null, no line is built and LineItemMaster keeps whatever value
            // it held before the call.
            var line = reader.ReadString();
            if (line != null)
            {
                LineItemMaster = new Quotation.clsLineItemMaster();
                LineItemMaster.LoadSerialization(line);
            }
            // ClientName comes after the line string, so it can only be read once the line has
            // been handled.
            ClientName = reader.ReadString();
        }
    }
}
