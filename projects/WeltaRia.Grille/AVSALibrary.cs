using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>
    /// The PK library that the program loads and hands to each script class it creates: runs a
    /// library function by name, or a function of a numbered PK library class.
    /// </summary>
    public abstract partial class AVSALibrary : AVSAObject
    {
        public abstract object RunFunction(string FunctionName, params object[] Parameters);

        public abstract object RunPKLibraryClassFunction(int LibraryID, string ClassName, string FunctionName, params object[] Parameters);

        /// <summary>Runs a function of a class of the PK library named as its file is (PK&lt;ID&gt;, or the ID alone).</summary>
        public virtual object RunPKLibraryClassFunction(string PKLibraryName, string ClassName, string FunctionName, params object[] Parameters)
        {
            int libraryID;
            string digits = (PKLibraryName ?? string.Empty).Trim();
            if (digits.StartsWith("PK", StringComparison.OrdinalIgnoreCase))
                digits = digits.Substring(2);
            if (!int.TryParse(digits, out libraryID))
                throw new ArgumentException("No PK library is named " + PKLibraryName, "PKLibraryName");
            return RunPKLibraryClassFunction(libraryID, ClassName, FunctionName, Parameters);
        }

        /// <summary>Runs PK library 215's dimension logic before a unit's dimension changes (as a library class calls it by its IDs).</summary>
        public virtual void BeforeWindowDimensionChangeLogic(Dimension NewDimension, Dimension OldDimension, AWindow SourceWindow)
        {
            RunPKLibraryClassFunction(215, "WindowDimensionLogic", "BeforeWindowDimensionChangeLogic", NewDimension, OldDimension, SourceWindow);
        }

        /// <summary>The special order hardware rows of a part family for a part lookup (PK library 200's CSSharedFunctions).</summary>
        public virtual System.Data.DataTable BOM_GetSpecialOrderHardware(string FamilyID, string PartLookup)
        {
            return (System.Data.DataTable)RunPKLibraryClassFunction(200, "CSSharedFunctions", "BOM_GetSpecialOrderHardware", this, FamilyID, PartLookup);
        }

        public TormeVex.Quotation.clsQuotation Quote { get; set; }

        public bool InSunRoomConfigurator { get; set; }

        /// <summary>The look a layout answer builds; a PK library that has looks constructs it, others have none.</summary>
        public virtual ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> ConstructLook(ConstructLookParameters parameters)
        {
            return null;
        }

        /// <summary>A base look of a look; a PK library that has looks constructs it, others have none.</summary>
        public virtual ABaseLook ConstructBaseLook(ConstructBaseLookParameters parameters)
        {
            return null;
        }

        /// <summary>Lets the PK library free what it holds.</summary>
        public virtual void Dispose()
        {
        }
    }
}
