/*
 * Wraps the quote service's favorite calls and turns favorites into and out of XML. Each call
 * opens its own QuoteService and disposes it before the result is used; arrays the service hands
 * back by ref become lists, with a null array giving an empty list or adding nothing.
 * GetFavoriteSerialization writes the form SaveFavorite sends, and LoadFavorite reads the form
 * GetAllUserFavorites receives, so the two must keep the same attribute names and formats.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>The quote service calls of the favorites window. A favorite travels as XML: its fields as attributes, its line as the line's serialization.</summary>
    public partial class RemoteDataAccess
    {
        /// <summary>Fills the list handed in with the user's favorites, each with its line when loadUnitConfiguration is set.</summary>
        public ReturnCodes GetAllUserFavorites(Guid userID, Favorites favorites, bool loadUnitConfiguration)
        {
            string[] serializations = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.GetAllUserFavorites(userID, loadUnitConfiguration, ref serializations);
            }
            // A null array adds nothing. The list handed in is not cleared, so favorites already
            // in it stay and each fetched one is appended after them.
            if (serializations != null)
                foreach (string serialization in serializations)
                    favorites.Add(LoadFavorite(serialization));
            return eResult;
        }

        public ReturnCodes GetUserFavoriteCount(Guid userID, ref int count)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetUserFavoriteCount(userID, ref count);
            }
        }

        /// <summary>Saves the favorite; it takes the ID the server gives it (0 when none came back).</summary>
        public ReturnCodes SaveFavorite(Favorite favorite)
        {
            // The current ID goes out by ref, and whatever the service returns in it is written
            // back to the favorite, whether or not eResult is Success.
            int favoriteID = favorite.FavoriteID;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.SaveFavorite(GetFavoriteSerialization(favorite), ref favoriteID);
            }
            favorite.FavoriteID = favoriteID;
            return eResult;
        }

        public ReturnCodes DeleteFavorite(int favoriteID, Guid userID)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.DeleteFavorite(favoriteID, userID);
            }
        }

        public ReturnCodes IsFavoriteNameUnique(Guid userID, string favoriteName, ref bool isUnique)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.IsFavoriteNameUnique(userID, favoriteName, ref isUnique);
            }
        }

        public ReturnCodes GetClientName(Guid clientID, ref string clientName)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetClientName(clientID, ref clientName);
            }
        }

        /// <summary>The IDs of the user's clients, into the list handed in.</summary>
        public ReturnCodes GetUsersToClients(ref List<Guid> clientIDs, Guid userID)
        {
            Guid[] aClientIDs = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.GetUsersToClients(userID, ref aClientIDs);
            }
            // The list is replaced, not appended to, whatever the result; a null array from the
            // service gives an empty list.
            clientIDs = new List<Guid>(aClientIDs ?? new Guid[0]);
            return eResult;
        }

        internal static string GetFavoriteSerialization(Favorite favorite)
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement("Favorite");
            doc.AppendChild(root);
            // Numbers use the invariant culture and Guids their default hyphenated form, so
            // LoadFavorite's int.Parse and new Guid read them back under any machine's culture.
            root.SetAttribute("FavoriteID", favorite.FavoriteID.ToString(CultureInfo.InvariantCulture));
            root.SetAttribute("UserID", favorite.UserID.ToString());
            root.SetAttribute("ClientID", favorite.ClientID.ToString());
            root.SetAttribute("BrandID", favorite.BrandID.ToString(CultureInfo.InvariantCulture));
            // Null strings are written as empty attributes, so LoadFavorite reads them back as
            // empty strings rather than null.
            root.SetAttribute("Name", favorite.Name ?? string.Empty);
            root.SetAttribute("Description", favorite.Description ?? string.Empty);
            // RoundtripKind keeps the DateTime's Kind (UTC, local or unspecified) in the text, so
            // LoadFavorite gets the same Kind back.
            root.SetAttribute("LastUpdated", XmlConvert.ToString(favorite.LastUpdatedDate, XmlDateTimeSerializationMode.RoundtripKind));
            root.SetAttribute("UnitConfigHashCode", favorite.UnitConfigHashCode ?? string.Empty);
            root.SetAttribute("UnitConfigHashCheckDigit", favorite.UnitConfigHashCheckDigit.ToString(CultureInfo.InvariantCulture));
            root.SetAttribute("UnitDrawingHashCode", favorite.UnitDrawingHashCode ?? string.Empty);
            root.SetAttribute("UnitDrawingHashCheckDigit", favorite.UnitDrawingHashCheckDigit.ToString(CultureInfo.InvariantCulture));
            // The line's serialization is set as the root's text, so its markup is escaped rather
            // than nested as elements; with no line, the root has no text.
            if (favorite.LineItemMaster != null)
                root.InnerText = favorite.LineItemMaster.GetSerialization();
            return doc.OuterXml;
        }

        internal static Favorite LoadFavorite(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            // GetAttribute gives an empty string for a missing attribute, so a missing FavoriteID,
            // BrandID, check digit or Guid makes int.Parse or new Guid throw, while the string
            // fields just come out empty.
            doc.LoadXml(serialization);
            XmlElement root = doc.DocumentElement;
            Favorite favorite = new Favorite
            {
                FavoriteID = int.Parse(root.GetAttribute("FavoriteID"), CultureInfo.InvariantCulture),
                UserID = new Guid(root.GetAttribute("UserID")),
                ClientID = new Guid(root.GetAttribute("ClientID")),
                BrandID = int.Parse(root.GetAttribute("BrandID"), CultureInfo.InvariantCulture),
                Name = root.GetAttribute("Name"),
                Description = root.GetAttribute("Description"),
                LastUpdatedDate = XmlConvert.ToDateTime(root.GetAttribute("LastUpdated"), XmlDateTimeSerializationMode.RoundtripKind),
                UnitConfigHashCode = root.GetAttribute("UnitConfigHashCode"),
                UnitConfigHashCheckDigit = int.Parse(root.GetAttribute("UnitConfigHashCheckDigit"), CultureInfo.InvariantCulture),
                UnitDrawingHashCode = root.GetAttribute("UnitDrawingHashCode"),
                UnitDrawingHashCheckDigit = int.Parse(root.GetAttribute("UnitDrawingHashCheckDigit"), CultureInfo.InvariantCulture)
            };
            // InnerText unescapes the text GetFavoriteSerialization wrote. An empty text leaves
            // LineItemMaster null, so a line whose serialization was empty comes back as no line.
            if (root.InnerText.Length > 0)
            {
                favorite.LineItemMaster = new clsLineItemMaster();
                favorite.LineItemMaster.LoadSerialization(root.InnerText);
            }
            return favorite;
        }
    }
}
