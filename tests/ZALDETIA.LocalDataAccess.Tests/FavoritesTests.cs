/*
 * Exercises the store's favorites, which are kept per user with an optional line item master, and
 * the brand filter that a user's UsersToBrands rows set, against a SQLite database created for
 * each test.
 */
using System;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    public class FavoritesTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void FavoritesAreSavedReadBackWithTheirLinesAndDeleted()
        {
            clsDataAccess access = db.Open();
            Favorite door = new Favorite { FavoriteID = 12, UserID = db.UserID, ClientID = Guid.NewGuid(), BrandID = 3, Name = "Door", Description = "A door", LastUpdatedDate = new DateTime(2020, 5, 1, 8, 30, 0),
                LineItemMaster = new clsLineItemMaster { Number = 12, Description = "Patio door" } };
            // Saving a new favorite returns true.
            Assert.True(access.SaveFavorite(door));
            // A favorite of another user, which the counts below for db.UserID must not include.
            access.SaveFavorite(new Favorite { FavoriteID = 13, UserID = Guid.NewGuid(), Name = "Another user's" });
            door.Name = "Patio";
            // Saving again with FavoriteID 12 updates the row: the count stays 1 and the name
            // reads back as Patio.
            access.SaveFavorite(door);

            Assert.Equal(1, access.GetUserFavoriteCount(db.UserID));
            // With both flags true the line item master comes back; with both false, as below, it
            // is null.
            Favorite read = access.GetAllUserFavorites(db.UserID, true, true).Single();
            // LastUpdatedDate comes back equal, time of day included.
            Assert.Equal(new object[] { 12, door.ClientID, 3, "Patio", "A door", door.LastUpdatedDate }, new object[] { read.FavoriteID, read.ClientID, read.BrandID, read.Name, read.Description, read.LastUpdatedDate });
            Assert.Equal(12, read.LineItemMaster.Number);
            Assert.Equal("Patio door", read.LineItemMaster.Description);
            Assert.Null(access.GetAllUserFavorites(db.UserID, false, false).Single().LineItemMaster);

            // Deleting takes both the favorite's id and its user.
            access.DeleteFavorite(12, db.UserID);
            Assert.Equal(0, access.GetUserFavoriteCount(db.UserID));
        }

        [Fact]
        public void BrandsAllowedAreTheUsersOrNoRestriction()
        {
            clsDataAccess access = db.Open();
            // With no UsersToBrands rows, the UserAssociate filter gives null, which means no
            // restriction.
            Assert.Null(access.GetBrandsAllowed(BrandFilterType.UserAssociate, db.UserID, null, true));
            db.Execute("INSERT INTO UsersToBrands (UserID, BrandID) VALUES (?, 4)", db.UserID);
            Assert.Equal(new[] { 4 }, access.GetBrandsAllowed(BrandFilterType.UserAssociate, db.UserID, null, true));
            // NoFilter gives null even though the user now has a brand.
            Assert.Null(access.GetBrandsAllowed(BrandFilterType.NoFilter, db.UserID, null, true));
        }
    }
}
