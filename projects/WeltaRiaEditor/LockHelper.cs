using System;
using System.Collections.Generic;
using System.Linq;
using WeltaRia;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Static factory that builds Lock descriptors for each editor area. Each method only picks a
	/// LockTypes value and the record keys; nothing here touches storage. Every lock carries at
	/// least one LockToRecord entry.
	/// </summary>
	public static class LockHelper
	{
		/// <summary>
		/// Create lock object for window set locks
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetLock(int WindowSetID, System.Guid UserID, string UserName)
		{
			// Whole window set lock, keyed by window set ID.
			return CreateLock(LockTypes.WindowSetLock, WindowSetID, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set fields locks
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetFieldsLock(int WindowSetID, System.Guid UserID, string UserName)
		{
			// Same type as the user-only overload below, but bound to one window set.
			return CreateLock(LockTypes.WindowSetFieldsLock, WindowSetID, UserID, UserName);
		}

        /// <summary>
        /// Create lock object for product list delete locks
        /// </summary>
        /// <param name="productListID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateProductListDeleteLock(int productListID, System.Guid userID, string userName)
        {
            // Delete lock for one product list. ProductListSetup is a separate type, so holding
            // one does not block the other.
            return CreateLock(LockTypes.ProductListDelete, productListID, userID, userName);
        }

        /// <summary>
        /// Create lock object for product list setup locks
        /// </summary>
        /// <param name="productListID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateProductListSetupLock(int productListID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.ProductListSetup, productListID, userID, userName);
        }

		/// <summary>
		/// Create lock object for window set fields locks
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetFieldsLock(System.Guid UserID, string UserName)
		{
			// User-only overload. It shares the WindowSetFieldsLock type with the per-record
			// overload, but its record entry is blank.
			return CreateLock(LockTypes.WindowSetFieldsLock, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set question assignment locks
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateLayoutQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetQuestionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set dimension assignment locks
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetDimensionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetDimensionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set stacking inclusions lock.
		/// </summary>
		/// <param name="UserID"> </param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetStackingInclusionsLock(System.Guid UserID, string UserName)
		{
			// User-only overload; the overload below binds the same type to one window set.
			return CreateLock(LockTypes.WindowSetStackingInclusionsLock, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set stacking inclusions lock.
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"> </param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetStackingInclusionsLock(int WindowSetID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetStackingInclusionsLock, WindowSetID, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window set system settings lock.
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetSystemSettings(int WindowSetID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetSystemSettingsLock, WindowSetID, UserID, UserName);
		}

		/// <summary>
		/// Create a wind set mull assignment lock
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateWindowSetMullAssignment(int WindowSetID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetMullAssignmentLock, WindowSetID, UserID, UserName);
		}

		/// <summary>
		/// Create a wind set mull assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateWindowSetMullAssignment(System.Guid UserID, string UserName)
		{
			// User-only overload of the mull assignment lock. Its single record entry is blank.
			return CreateLock(LockTypes.WindowSetMullAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create a window set standard lock
		/// </summary>
		/// <param name="WindowSetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSetStandardLock(int WindowSetID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetStandardLock, WindowSetID, UserID, UserName);
		}

        /// <summary>
        /// Create a window set limitations lock
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateWindowSetLimitationValuesLock(System.Guid UserID, string UserName)
        {
            // User-only lock. CreateLimitationValuesLock dispatches here for
            // LimitationTypes.WindowSet.
            return CreateLock(LockTypes.WindowSetLimitationValuesLock, UserID, UserName);
        }

		#region Window Object Locks
		/// <summary>
		/// Create lock object for window locks
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowLock, WindowID, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window fields locks
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowFieldsLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowFieldsLock, WindowID, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window question assignment locks
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowQuestionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create lock object for window dimension assignment locks
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowDimensionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowDimensionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create window stacking inclusions lock.
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowStackingInclusionsLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowStackingInclusionsLock, WindowID, UserID, UserName);
		}

		/// <summary>
		/// Create window system settings lock.
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowSystemSettingsLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSystemSettingsLock, WindowID, UserID, UserName);
		}

		/// <summary>
		/// Create window Standards Lock
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowStandardsLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowStandardsLock, WindowID, UserID, UserName);
		}

		/// <summary>
		/// Create window grille app assignment lock
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowGrilleAppAssigmentLock(int WindowID, System.Guid UserID, string UserName)
		{
            return CreateLock(LockTypes.WindowGrilleAppAssigmentLock, WindowID, UserID, UserName);
		}
		
		/// <summary>
		/// Create window grille pattern assignment lock
		/// </summary>
		/// <param name="WindowID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWindowGrillePatternAssignmentLock(int WindowID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowGrillePatternAssignmentLock, WindowID, UserID, UserName);
		}

        /// <summary>
        /// User-only lock for window limitation values. CreateLimitationValuesLock dispatches here
        /// for LimitationTypes.Window.
        /// </summary>
        public static Lock CreateWindowLimitationValuesLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.WindowLimitationValuesLock, UserID, UserName);
        }

		#endregion

        #region Mull Object Locks
		/// <summary>
		/// Create mull value field lock
		/// </summary>
		/// <param name="MullID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateMullValueFieldsLock(System.Guid MullID, System.Guid UserID, string UserName)
		{
			// Mull value fields are keyed by Guid, so the entry's RecordGuid is set and RecordID
			// keeps its default.
			return CreateLock(LockTypes.MullValueFieldsLock, MullID, UserID, UserName);
		}

		/// <summary>
		/// Create mull window question assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateMullQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.MullQuestionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create a window set mull assignment lock
		/// </summary>
		/// <param name="WindowsetID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateMullAsignmentLock(int WindowsetID, System.Guid UserID, string UserName)
		{
			// Uses the MullLock type keyed by window set ID. The CreateWindowSetMullAssignment
			// overloads use WindowSetMullAssignmentLock instead, so the two never collide.
			return CreateLock(LockTypes.MullLock, WindowsetID, UserID, UserName);
		}

        /// <summary>
        /// Create mull window fields lock
        /// </summary>
        /// <param name="MullID"></param>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateMullFieldsLock(int MullID, System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.MullFieldsLock, MullID, UserID, UserName);
        }
        #endregion

        #region GrilleApp Object Locks
		/// <summary>
		/// Create grille app fields lock
		/// </summary>
		/// <param name="GAI"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateGrilleAppFieldsLock(int GAI, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.GrilleAppFieldsLock, GAI, UserID, UserName);
		}

		/// <summary>
		/// Create grille app question assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateGrilleAppQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.GrilleAppQuestionAssignmentLock, UserID, UserName);
		}
		#endregion

		#region GrillePattern Object locks
		/// <summary>
		/// Create grille pattern fields lock
		/// </summary>
		/// <param name="GPI"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateGrillePatternFields(int GPI, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.GrillePatternFieldsLock, GPI, UserID, UserName);
		}

		/// <summary>
		/// Create grille pattern question assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateGrillePatternQuestionAssignmentLock(Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.GrillePatternQuestionAssignmentLock, UserID, UserName);
		}
		#endregion

		#region Wrapping Object Locks
		/// <summary>
		/// Create wrapping lock
		/// </summary>
		/// <param name="WrappingID"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWrappingLock(int WrappingID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WrappingEditLock, WrappingID, UserID, UserName);
		}

		/// <summary>
		/// Create wrapping question assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
        public static Lock CreateWrappingQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WrappingQuestionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create wrapping question assignment lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
        /// <param name="WrappingID"></param>
		/// <returns></returns>
        public static Lock CreateWrappingQuestionAssignmentLock(int WrappingID, System.Guid UserID, string UserName)
		{
			// Binds the wrapping question assignment type to one wrapping record. The overload
			// above has a blank entry instead.
			return CreateLock(LockTypes.WrappingQuestionAssignmentLock, WrappingID, UserID, UserName);
		}

		/// <summary>
		/// Create wrapping question group lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateWrappingQuestionGroupLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WrappingQuestionGroupLock, UserID, UserName);
		}
		#endregion

		#region Pricing Objects Lock
		/// <summary>
		/// Locks one price book by its ID.
		/// </summary>
		public static Lock CreatePriceBookLock(int PriceBookID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.PriceBookLock, PriceBookID, UserID, UserName);
		}

		/// <summary>
		/// Two-record lock. The pair (lookup, price book) identifies the range, so the same lookup
		/// ID in two price books gives two distinct locks.
		/// </summary>
		public static Lock CreatePricingRangeLock(int PriceBookID, int LookupID, System.Guid UserID, string UserName)
		{
			// Only difference is price book ID
			List<int> lstIDs = new List<int>();
			// Order 1 is the lookup ID and Order 2 is the price book ID. The other pricing pair
			// locks keep this same order: the item first, the book second.
			lstIDs.Add(LookupID);
			lstIDs.Add(PriceBookID);

			return CreateLock(LockTypes.PriceBookPricingRangeLock, lstIDs, UserID, UserName);
		}

		public static Lock CreatePricingVariableLock(int PriceBookID, int VariableID, System.Guid UserID, string UserName)
		{			
			// Only difference is price book ID
			List<int> lstIDs = new List<int>();
			lstIDs.Add(VariableID);
			lstIDs.Add(PriceBookID);

			return CreateLock(LockTypes.PriceBookPricingVariableLock, lstIDs, UserID, UserName);
		}

		/// <summary>
		/// Keyed by price book alone, so one custom function lock covers the whole book.
		/// </summary>
		public static Lock CreatePricingCustomFunctionLock(int PriceBookID, System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.PriceBookPricingCustomFunctionLock, PriceBookID, UserID, UserName);
		}

		/// <summary>
		/// Key is (ModID at Order 1, PriceBookID at Order 2), in the same order as the other
		/// pricing pair locks.
		/// </summary>
		public static Lock CreatePricingModLock(int PriceBookID, int ModID, System.Guid UserID, string UserName)
		{
			List<int> lstIDs = new List<int>();
			lstIDs.Add(ModID);
			lstIDs.Add(PriceBookID);

			return CreateLock(LockTypes.PriceBookPricingModLock, lstIDs, UserID, UserName);
		}

		/// <summary>
		/// Key is (LookupID at Order 1, PriceBookID at Order 2).
		/// </summary>
		public static Lock CreatePricingDimLookup(int PriceBookID, int LookupID, System.Guid UserID, string UserName)
		{
			List<int> lstIDs = new List<int>();
			lstIDs.Add(LookupID);
			lstIDs.Add(PriceBookID);

			return CreateLock(LockTypes.PriceBookPricingDimLookupLock, lstIDs, UserID, UserName);
		}

		/// <summary>
		/// Key is (LookupID at Order 1, PriceBookID at Order 2). Only the lock type separates this
		/// from the dimension lookup lock.
		/// </summary>
		public static Lock CreatePricingNonDimLookup(int PriceBookID, int LookupID, System.Guid UserID, string UserName)
		{
			List<int> lstIDs = new List<int>();
			lstIDs.Add(LookupID);
			lstIDs.Add(PriceBookID);

			return CreateLock(LockTypes.PriceBookPricingNonDimLookupLock, lstIDs, UserID, UserName);
		}

		#endregion

		public static Lock CreateStackingRelationshipsLock(TemplateTypes eType, System.Guid UserID, string UserName)
		{
			// The TemplateTypes value is cast to int and stored as the RecordID. The lock is
			// therefore per template type, not per record. Changing the enum's numbers changes
			// which locks collide.
			return CreateLock(LockTypes.WindowStackingRelationshipLock, (int) eType, UserID, UserName);
		}

		/// <summary>
		/// Create tree selector lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateTreeLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.TreeLock, UserID, UserName);
		}

		/// <summary>
		/// Create room question lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateRoomQuestionAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowSetRoomQuestionAssignmentLock, UserID, UserName);
		}

		/// <summary>
		/// Create drawing offset lock
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateDrawingOffsetLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.WindowDrawingOffsetLock, UserID, UserName);
		}

        /// <summary>
        /// Create configurator limitation values lock
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateConfiguratorLimitationValuesLock(System.Guid UserID, string UserName)
        {
            // CreateLimitationValuesLock dispatches here for LimitationTypes.Configurator.
            return CreateLock(LockTypes.ConfigLimitationValuesLock, UserID, UserName);
        }

        /// <summary>
        /// Create limitation values lock for windows, wondow sets, and configurator
        /// </summary>
        /// <param name="eType"></param>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateLimitationValuesLock(LimitationTypes eType, System.Guid UserID, string UserName)
        {
            // Only the Window, WindowSet and Configurator types map to a lock.
            switch (eType)
            {
                // Window
                case LimitationTypes.Window:
                    return CreateWindowLimitationValuesLock(UserID, UserName);

                // WindowSet
                case LimitationTypes.WindowSet:
                    return CreateWindowSetLimitationValuesLock(UserID, UserName);

                // Configurator
                case LimitationTypes.Configurator:
                    return CreateConfiguratorLimitationValuesLock(UserID, UserName);
            }

            // Any other LimitationTypes value returns null, so callers must check the result.
            return null;
        }

        /// <summary>
        /// Create grille assignment lock
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateGrilleAssignmentLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.DrawingElementAssignment, UserID, UserName);
		}

		/// <summary>
		/// Create lock for dimension filtering methods.
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateDimensionFilteringLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.DimensionFiltering, UserID, UserName);
		}

		/// <summary>
		/// Create lock for template definitions.
		/// </summary>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateTemplateDefinitionsLock(System.Guid UserID, string UserName)
		{
			return CreateLock(LockTypes.TemplateDefinitionsLock, UserID, UserName);
		}

        /// <summary>
        /// Create lock for import track points.
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateImportTrackPointLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.ImportTrackPoint, UserID, UserName);
        }

        /// <summary>
        /// Created lock for EDML Models.
        /// </summary>
        /// <param name="ModelID"></param>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEDMLModelLock(int ModelID, System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EDMLModelDrawingsLock, ModelID, UserID, UserName);
        }

        /// <summary>
        /// User-only lock of type NFRCLock.
        /// </summary>
        public static Lock CreateNFRCLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.NFRCLock, UserID, UserName);
        }

        /// <summary>
        /// Create lock for entry door group
        /// </summary>
        /// <param name="EntryDoorGroupID"></param>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorGroupLock(int EntryDoorGroupID, System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EntryDoorGroupLock, EntryDoorGroupID, UserID, UserName);
        }

        /// <summary>
        /// Create entry door call size assignment lock
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorCallSizeAssignmentLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EntryDoorCallSizeAssignmentLock, UserID, UserName);
        }

        /// <summary>
        /// Create entry door question assignment lock
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorQuestionAssignmentLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EntryDoorQuestionAssignmentLock, UserID, UserName);
        }

        /// <summary>
        /// Create glass definition lock for entry door group
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorGlassDefinitionsLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EntryDoorGlassDefinitionsLock, UserID, UserName);
        }

        /// <summary>
        /// Create glass definition lock for entry door group
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorGlassDefinitionsLock(System.Guid UserID, string UserName, int RecordID)
        {
            // The record ID comes last in this overload's parameters, unlike most methods here,
            // but is passed as the record key.
            return CreateLock(LockTypes.EntryDoorGlassDefinitionsLock, RecordID, UserID, UserName);
        }

        /// <summary>
        /// Create slab definition lock for entry door group
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorSlabDefinitionsLock(System.Guid UserID, string UserName, int RecordID)
        {
            // The parameter order is (user, name, record), the same as the glass definitions
            // overload.
            return CreateLock(LockTypes.EntryDoorSlabDefinitionsLock, RecordID, UserID, UserName);
        }

        /// <summary>
        /// Create slab definition lock for entry door group
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorSlabDefinitionsLock(System.Guid UserID, string UserName)
        {
            // User-only overload with a blank record entry.
            return CreateLock(LockTypes.EntryDoorSlabDefinitionsLock, UserID, UserName);
        }

        /// <summary>
        /// Create offsets lock for entry door group
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateEntryDoorOffsetsLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.EntryDoorOffsetsLock, UserID, UserName);
        }

        /// <summary>
        /// Create window set detail drawings lock
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateDetailDrawingsLock(System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.WindowSetDetailDrawingsLock, userID, userName);
        }

		public static Lock CreateCustomFunctionLock(SimpleRuleTypes type, System.Guid userID, string userName)
		{
			// The SimpleRuleTypes value is stored as the RecordID, giving one lock per rule type.
			return CreateLock(LockTypes.SimpleRuleCustomFunctionLock, (int)type, userID, userName);
		}

        /// <summary>
        /// Gets simple rule order lock for a single group.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <param name="ruleListID"></param>
        /// <param name="groupID"></param>
        /// <returns></returns>
        public static Lock CreateOrderLockForSingleGroup(System.Guid userID, string userName, int ruleListID, int groupID)
        {
            // Keyed by group ID. RuleListID is set afterwards to carry the owning rule list.
            LockTypes lockType = LockTypes.SimpleRuleListGroupsOrderLock;
            Lock ruleListLock = CreateLock(lockType, groupID, userID, userName);
            // No null check is needed: the single-ID CreateLock overload always returns a new
            // Lock.
            ruleListLock.RuleListID = ruleListID;

            return ruleListLock;
        }

        /// <summary>
        /// Gets simple rule order lock for one or more groups.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <param name="ruleListID"></param>
        /// <param name="groupIDs"></param>
        /// <returns></returns>
        public static Lock CreateOrderLockForGroups(System.Guid userID, string userName, int ruleListID, List<int> groupIDs)
        {
            LockTypes lockType = LockTypes.SimpleRuleListGroupsOrderLock;
            // Null when groupIDs is null or empty. RuleListID is then left unset because there is
            // no lock.
            Lock ruleListLock = CreateLock(lockType, groupIDs, userID, userName);
            if (ruleListLock != null)
                ruleListLock.RuleListID = ruleListID;

            return ruleListLock;
        }

        /// <summary>
        /// Gets simple rule detail lock for a single rule.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <param name="ruleListID"></param>
        /// <param name="ruleID"></param>
        /// <returns></returns>
        public static Lock CreateDetailLockForSingleRule(System.Guid userID, string userName, int ruleListID, int ruleID)
        {
            LockTypes lockType = LockTypes.SimpleRuleListRulesDetailLock;
            Lock ruleLock = CreateLock(lockType, ruleID, userID, userName);
            // The single-ID overload never returns null, so RuleListID can be assigned directly.
            ruleLock.RuleListID = ruleListID;

            return ruleLock;
        }

        /// <summary>
        /// Gets simple rule detail lock for a one or more rules.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <param name="ruleListID"></param>
        /// <param name="ruleIDs"></param>
        /// <returns></returns>
        public static Lock CreateDetailLockForRules(System.Guid userID, string userName, int ruleListID, List<int> ruleIDs)
        {
            LockTypes lockType = LockTypes.SimpleRuleListRulesDetailLock;
            // Null for a null or empty ruleIDs list.
            Lock ruleLock = CreateLock(lockType, ruleIDs, userID, userName);
            if (ruleLock != null)
                ruleLock.RuleListID = ruleListID;

            return ruleLock;
        }

        /// <summary>
        /// Create rule list lock
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <param name="ruleListID"></param>
        /// <returns></returns>
        public static Lock CreateRuleListLock(System.Guid userID, string userName, int ruleListID)
        {
            LockTypes lockType = LockTypes.SimpleRuleListLock;
            // The rule list ID is used both as the record key and as RuleListID.
            Lock ruleListLock = CreateLock(lockType, ruleListID, userID, userName);
            ruleListLock.RuleListID = ruleListID;

            return ruleListLock;
        }

        /// <summary>
        /// Create lock for nomenclature version window set assignment
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateNomenclatureVersionWindowSets(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.NomenclatureVersionWindowSets, versionID, userID, userName);
        }

        /// <summary>
        /// Create lock for drawing parameter lookup tables
        /// </summary>
        /// <param name="nDPLookupTableID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateDrawingParameterLookupTable(int nDPLookupTableID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.DrawingParameterLookupTable, nDPLookupTableID, userID, userName);
        }

        /// <summary>
        /// Create lock for nomenclature rule editor
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateNomenclatureRuleEditorLock(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.NomenclatureRuleEditor, versionID, userID, userName);
        }

        /// <summary>
        /// User-only lock for client grouping management.
        /// </summary>
        public static Lock CreateClientGroupingManagementLock(System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.ClientGroupManagement, userID, userName);
        }
        
        /// <summary>
        /// Create lock for xpkapp licensing wizard CreateNewPK screen.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateCreateNewPKLock(System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.CreateNewPK, userID, userName);
        }
        
        /// <summary>
        /// Create soft lock for xpkapp licensing wizard CreateNewPK screen.
        /// 
        /// **!! NOTE:  Only difference between this and the
        /// CreateCreateNewPKLock is that we need the same userID for 
        /// business objects so it can detect it as the same user across
        /// data connections and verify if there's already an existing lock
        /// PKEditCommon.FetchExistingLock.  In all other cases where we
        /// need to see if there's an existing lock, we need to distinguish
        /// between user that's locking and a different one, e.g. cmdOK_Click
        /// events.  
        /// 
        /// If we didn't make this distinction here we'd run into re-entrant
        /// problems with the wizard backbutton because FetchExistingLock also
        /// messes with the database lock.
        /// </summary>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateCreateNewPKSoftLock(System.Guid userID, string userName)
        {
            // Uses the same user-only builder as CreateCreateNewPKLock, with a different LockTypes
            // value. The caller's userID is kept as given, as the summary above requires.
            return CreateLock(LockTypes.CreateNewPKSoftLock, userID, userName);
        }
        
        /// <summary>
        /// Create hard lock for brand new XPKApp.  Designed for stopping a default
        /// client from being accidentally overwritten.  Such clients have an empty guid.
        /// </summary>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateCreateNewPKHardLock(string userName)
        {
            // Guid.NewGuid() gives each hard lock a fresh UserID, so two calls never share a user
            // identity, even for the same userName. UserSpecific is set to false here, unlike
            // every other user-only lock.
            return CreateLock(LockTypes.CreateNewPKHardLock, Guid.NewGuid(), userName, false);
        }

        /// <summary>
        /// Create lock for custom calculations
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateCustomCalculationLock(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.CustomCalculation, versionID, userID, userName);
        }

        /// <summary>
        /// Create lock for attribute rule lookup table
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateAttributeRuleLookupLock(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.AttributeRuleLookupTable, versionID, userID, userName);
        }

        /// <summary>
        /// Create lock for dimension rule lookup table
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateDimensionRuleLookupLock(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.DimensionRuleLookupTable, versionID, userID, userName);
        }

        /// <summary>
        /// Create lock for range rule lookup table
        /// </summary>
        /// <param name="versionID"></param>
        /// <param name="userID"></param>
        /// <param name="userName"></param>
        /// <returns></returns>
        public static Lock CreateRangeRuleLookupLock(int versionID, System.Guid userID, string userName)
        {
            return CreateLock(LockTypes.RangeRuleLookupTable, versionID, userID, userName);
        }

        /// <summary>
        /// Create lock for question extra fields
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateQuestionExtraFieldLock(Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.QuestionExtraFieldLock, UserID, UserName);
        }


        /// <summary>
        /// User-only lock for the looks setup area.
        /// </summary>
        public static Lock CreateLooksSetupLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.LooksSetupLock, UserID, UserName);
        }

        /// <summary>
        /// Create lock for Standard Size Rec Award
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static Lock CreateStandardSizeRecAwardLock(System.Guid UserID, string UserName)
        {
            return CreateLock(LockTypes.StandardSizeRecAward, UserID, UserName);
        }

        /// <summary>
        /// Gets the enum's numeric value as an int (SoftLock only).  Used to get the lock
        /// type of the other xpkapp calling this lock type in 
        /// CreateNewPKControl.FetchExistingLock.  We need to know who has the lock
        /// since we want to try to fetch the exact same lock the other xpkapp has.
        /// </summary>
        /// <returns></returns>
        public static int GetSoftLockNumericValue()
        {
            // Returns the int value of CreateNewPKSoftLock, so callers can compare it against a
            // stored numeric lock type. Reordering or renumbering the LockTypes enum changes this
            // value.
            return (int)LockTypes.CreateNewPKSoftLock;
        }

		#region Basic lock functions

		/// <summary>
		/// Create a lock by first creating an empty lock record
		/// </summary>
		/// <param name="eType"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		public static Lock CreateLock(LockTypes eType, System.Guid UserID, string UserName)
		{
			// make it standard
			return CreateLock(eType, UserID, UserName, true); 
		}

		/// <summary>
		/// Single-record builder. The entry gets Order = 1 and the given RecordID. UserSpecific is
		/// not assigned here, so it keeps the Lock default.
		/// </summary>
		public static Lock CreateLock(LockTypes eType, int RecordID, System.Guid UserID, string UserName)
		{
			Lock objLock = new Lock();
			// The record list is created before any entry is added, because Add is called on it
			// below.
			objLock.LockToRecords = new LockToRecordList();
			objLock.Type = eType;
			objLock.UserID = UserID;
			objLock.UserName = UserName;

			LockToRecord ltr = new LockToRecord();
			ltr.Order = 1;
			ltr.RecordID = RecordID;
			objLock.LockToRecords.Add(ltr);

			return objLock;
		}

		/// <summary>
		/// Shared builder for locks not tied to a record. It adds a single blank LockToRecord, so
		/// the list is never empty. That entry's Order, RecordID and RecordGuid keep their default
		/// values. UserSpecific is true for every caller except CreateCreateNewPKHardLock.
		/// </summary>
		private static Lock CreateLock(LockTypes eType, System.Guid UserID, string UserName, bool userSpecific)
		{
			Lock objLock = new Lock();
			objLock.LockToRecords = new LockToRecordList();
			objLock.Type = eType;
			objLock.UserID = UserID;
			objLock.UserName = UserName;
			objLock.UserSpecific = userSpecific;
			// The blank entry is added, not skipped, so this lock's record list has the same shape
			// as a record-bound lock with one entry.
			objLock.LockToRecords.Add(new LockToRecord());

			return objLock;
		}

		/// <summary>
		/// Guid-keyed variant of the single-record builder. The entry gets Order = 1 and
		/// RecordGuid; RecordID is not assigned.
		/// </summary>
		private static Lock CreateLock(LockTypes eType, System.Guid RecordGuid, System.Guid UserID, string UserName)
		{
			Lock objLock = new Lock();
			objLock.LockToRecords = new LockToRecordList();
			objLock.Type = eType;
			objLock.UserID = UserID;
			objLock.UserName = UserName;

			LockToRecord ltr = new LockToRecord();
			ltr.Order = 1;
			ltr.RecordGuid = RecordGuid;
			objLock.LockToRecords.Add(ltr);

			return objLock;
		}

		/// <summary>
		/// Create a lock with one ordered lock record per record ID
		/// </summary>
		/// <param name="eType"></param>
		/// <param name="RecordIDs"></param>
		/// <param name="UserID"></param>
		/// <param name="UserName"></param>
		/// <returns></returns>
		private static Lock CreateLock(LockTypes eType, List<int> RecordIDs, System.Guid UserID, string UserName)
		{
			// A null or empty ID list gives null, not a lock with no records. Callers must
			// null-check; CreateOrderLockForGroups and CreateDetailLockForRules already do.
			if (RecordIDs == null || RecordIDs.Count == 0)
				return null;

			Lock objLock = null;

			objLock = new Lock();
			objLock.LockToRecords = new LockToRecordList();
			objLock.Type = eType;
			objLock.UserID = UserID;
			objLock.UserName = UserName;

			// One entry is added per list element, in list order. Duplicate IDs are not removed,
			// so a repeated ID yields two entries with different Order values.
			for (int i = 0; i < RecordIDs.Count; i++)
			{
				LockToRecord ltr = new LockToRecord();

				// Order is 1-based, matching the single-record overloads, which use Order = 1. For
				// example, IDs {42, 7} give (Order 1, 42) and (Order 2, 7).
				ltr.Order = i + 1;
				ltr.RecordID = RecordIDs[i];

				objLock.LockToRecords.Add(ltr);
			}

			return objLock;
		}
		#endregion
	}
}
