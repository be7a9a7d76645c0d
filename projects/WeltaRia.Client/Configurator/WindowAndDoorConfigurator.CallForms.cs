/*
 * Gives the configurator's fuller methods short overloads that fill in fixed arguments and forward
 * the call. Several chain through one another, so ConvertExistingLIMToWG(lom) reaches the
 * four-argument form as (lom, false, TQWinAssessmentTypes.None, true), and a default changed in a
 * middle overload reaches every shorter one. Two of them read instance state: CreateNewLIM passes
 * AllowMultiSelect and CreateDec passes iconAppIcon.
 */
using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;

namespace WeltaRia
{
    /// <summary>
    /// The shorter forms in which WeltaRia.Client's pieces call the configurator's own conversions and steps. Each
    /// hands on what the pieces' callers of the full form pass in its place.
    /// </summary>
    public partial class WindowAndDoorConfigurator
    {
        /// <summary>
        /// The defaults, in order into the full form: price locking off, groupings on, special
        /// order BOM sync off, special BOM on, copy off, combined update off, client machine BOM
        /// on, configuration method Direct, not for BOM generation.
        /// </summary>
        private clsLineItemMaster ConvertWGToLIMForExistingLine(clsLineItemMaster oldLIM, AWindowGroup wg)
        {
            return ConvertWGToLIMForExistingLine(oldLIM, wg, false, true, false, true, false, false, true, InitialConfigurationMethods.Direct, false, null, false);
        }

        private clsLineItemMaster ConvertWGToLIMForExistingLine(clsLineItemMaster oldLIM, AWindowGroup wg, bool priceLockingFlag, bool generateGroupings,
            bool syncSpecialOrderBOM, bool generateSpecialBOM, bool copyLM, bool combinedUpdateAndChangeForAlternate, bool generateBOMForClientMachine,
            InitialConfigurationMethods updatedConfigurationMethod, bool forBOMGeneration)
        {
            // Fills the last two arguments with null and false, the same values the two-argument
            // form ends up passing.
            return ConvertWGToLIMForExistingLine(oldLIM, wg, priceLockingFlag, generateGroupings, syncSpecialOrderBOM, generateSpecialBOM, copyLM,
                combinedUpdateAndChangeForAlternate, generateBOMForClientMachine, updatedConfigurationMethod, forBOMGeneration, null, false);
        }

        private clsLineItemMaster ConvertWGToLIMForNewLine(clsLineItemMaster shellLIM, AWindowGroup wg)
        {
            // Goes through the three-argument form, so a new line gets status NotSet, then false
            // and true.
            return ConvertWGToLIMForNewLine(shellLIM, wg, ConfigurationStatus.NotSet);
        }

        private clsLineItemMaster ConvertWGToLIMForNewLine(clsLineItemMaster shellLIM, AWindowGroup wg, ConfigurationStatus StainedGlassStatus)
        {
            return ConvertWGToLIMForNewLine(shellLIM, wg, StainedGlassStatus, false, true);
        }

        private AWindowGroup ConvertExistingLIMToWG(clsLineItemMaster lom)
        {
            return ConvertExistingLIMToWG(lom, false);
        }

        private AWindowGroup ConvertExistingLIMToWG(clsLineItemMaster lom, bool newLineFromCopy)
        {
            return ConvertExistingLIMToWG(lom, newLineFromCopy, TQWinAssessmentTypes.None);
        }

        private AWindowGroup ConvertExistingLIMToWG(clsLineItemMaster lom, bool newLineFromCopy, TQWinAssessmentTypes LoadAssessmentConfiguration)
        {
            // The last step of the chain; true is the value that every shorter form ends up
            // passing.
            return ConvertExistingLIMToWG(lom, newLineFromCopy, LoadAssessmentConfiguration, true);
        }

        private DEC.DecDialogResults RunCombinedProductSelectionAndDECForEdit(AWindowGroup wg, clsLineItemMaster originalLIM, bool allowMultiSelectParam,
            clsLineItemMaster baseLIMObjectForNewLines, out LineItemMasterList outputLineItemMasters)
        {
            // The out list is filled by the fuller form; null goes in its last parameter.
            return RunCombinedProductSelectionAndDECForEdit(wg, originalLIM, allowMultiSelectParam, baseLIMObjectForNewLines, out outputLineItemMasters, null);
        }

        private void RunCombinedProductSelectionAndDECForSingleNewLine(clsLineItemMaster baseLIM, out clsLineItemMaster outputLIM,
            CommonLibrary.IASIProgressCallback4 quoteOpenProgressDialog, string touchQuoteParamsSerialized)
        {
            RunCombinedProductSelectionAndDECForSingleNewLine(baseLIM, out outputLIM, quoteOpenProgressDialog, touchQuoteParamsSerialized, null);
        }

        /// <summary>A new line in the pure configurator: the accept-new button shows when several products may be chosen.</summary>
        private DEC.DecDialogResults CreateNewLIM(ref clsLineItemMaster lom)
        {
            // The multi-select choice comes from the AllowMultiSelect property as it stands at
            // call time.
            return CreateNewLIM(ref lom, AllowMultiSelect);
        }

        public bool GenerateLineItemMaster(AWindowGroup oWG, out clsLineItemMaster OutputLine)
        {
            return GenerateLineItemMaster(oWG, out OutputLine, null);
        }

        public AWindowGroup GetNewWindowGroup()
        {
            // Both GetNewWindowGroup() and GenerateLineItemMaster(oWG, out OutputLine) pass null
            // for their last argument.
            return GetNewWindowGroup(null);
        }

        private IDecInterface CreateDec(bool? UseGraphicDec, AWindowGroup oWG, bool AddingStandard, bool AddingWindowsetStandard, SpecialOrderStatus status,
            bool Edit, bool DisableAddDelete, bool preLoading)
        {
            // Adds the configurator's iconAppIcon as the last argument, so callers need not hold
            // it.
            return CreateDec(UseGraphicDec, oWG, AddingStandard, AddingWindowsetStandard, status, Edit, DisableAddDelete, preLoading, iconAppIcon);
        }
    }
}
