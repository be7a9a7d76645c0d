using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media.Imaging;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.DECGraphic.Steps;

namespace WeltaRia.DECGraphic
{
    /// <summary>The DEC graphic steps' shared work: a question's answer tiles, their images, and stacking a unit beside others.</summary>
    public static class ConfigurationHelper
    {
        /// <summary>
        /// One tile a shown answer of the question (the session's answers for it), sized for the step;
        /// the tile of the answer chosen now comes back in currentControl, and breakouts tells whether
        /// the question is broken out into one question a unit.
        /// </summary>
        public static List<BaseAnswerControlWPF> RefreshQuestionAnswers(QuestionInformation question, out BaseAnswerControlWPF currentControl,
            CombinedProductSelectionAndDECConfiguration configInfo, List<QuickCode> quickCodes, ref Favorites favorites, NumericDisplayParameters numericDisplayParameters,
            bool callWidthDimensionUsesDiffersBreakout, bool callHeightDimensionUsesDiffersBreakout, ProductTreeInfo productTree,
            QuestionSectionInformation productSelectionSection, out bool breakouts, Collection<ResourceDictionary> dictionaries,
            AnswerPredictionParameters pricing, clsQuotation clonedQuote, List<QuestionSectionInformation> questionSections,
            QuoteClonedEventHandler quoteCloned, bool showCaptions, int productImageSize, int answerImageSize)
        {
            currentControl = null;
            breakouts = question.HasDiffersBreakoutQuestions;
            AnswerTag selected;
            // The answers do not depend on the session's context.
            var answers = ConfigurationSessionHelper.GetAnswerTagsForQuestion(question, false, false, out selected, configInfo,
                ConfigurationSessionContexts.GeneralNewConfigurationFlow, false, productSelectionSection, numericDisplayParameters, productTree, quickCodes);
            var controls = new List<BaseAnswerControlWPF>();
            foreach (var answer in answers)
            {
                var control = new AnswerControlWPF(configInfo, showCaptions, false, answer, question, pricing, quoteCloned);
                control.SetOverallSize(question.TreeNode != null ? productImageSize : answerImageSize, showCaptions);
                if (selected != null && ReferenceEquals(answer.Answer, selected.Answer) && ReferenceEquals(answer.TreeNode, selected.TreeNode))
                {
                    currentControl = control;
                }

                controls.Add(control);
            }

            return controls;
        }

        /// <summary>
        /// Shows each tile's answer image (its help image) as the tile's background: the brand's
        /// localized image for the current culture where there is one, else its static image. The
        /// image folders are the brand's configurator images path's (once set, they are kept).
        /// </summary>
        public static void LoadImageBackground(object state, List<BaseAnswerControlWPF> controls, int brandID, ThreadCultureParameters culture,
            CombinedProductSelectionAndDECConfiguration configInfo, ref System.Windows.Forms.ImageList staticImages, ref string imagesFolderPath,
            ref string imagesLocalizedFolderPath, bool onlyMissing)
        {
            if (string.IsNullOrEmpty(imagesFolderPath))
            {
                IAppDataAccess dataAccess;
                if (!configInfo.AllDataAccess.All.TryGetValue(brandID, out dataAccess))
                {
                    dataAccess = configInfo.MainDataAccess;
                }

                imagesFolderPath = Path.Combine(dataAccess.ConfiguratorImagesPath ?? string.Empty, "Static");
                imagesLocalizedFolderPath = Path.Combine(dataAccess.ConfiguratorImagesPath ?? string.Empty, "Localized",
                    culture == null || culture.ThreadUICulture == null ? string.Empty : culture.ThreadUICulture.Name);
            }

            foreach (var control in controls)
            {
                var image = control.AnswerTag == null || control.AnswerTag.Answer == null ? null : control.AnswerTag.Answer.HelpImage;
                if (string.IsNullOrEmpty(image))
                {
                    continue;
                }

                var path = Path.Combine(imagesLocalizedFolderPath, image);
                if (!File.Exists(path))
                {
                    path = Path.Combine(imagesFolderPath, image);
                }

                if (File.Exists(path))
                {
                    control.SetBackgroundImage(new BitmapImage(new Uri(Path.GetFullPath(path))));
                }
            }
        }

        /// <summary>Stacks the window set beside the units at the sites (the session's side by side stacking).</summary>
        public static bool PerformSideBySideStackingLogic(AWindowset newWindowset, bool existingWindowset, int existingWindowsetIndex,
            MullingSiteList mullingSites, bool copyingUnit, AWindowset copiedUnit, BeforeStackingRulesDisplayedParameters.StackingRulesMode stackingRulesMode,
            AddFormBusinessLogic addFormBusinessLogic, AWindowGroup windowGroup, CombinedProductSelectionAndDECConfiguration configInfo,
            NumericDisplayParameters numericDisplayParameters)
        {
            return ConfigurationSessionHelper.PerformSideBySideStackingLogic(newWindowset, existingWindowset, existingWindowsetIndex, mullingSites,
                copyingUnit, copiedUnit, stackingRulesMode, addFormBusinessLogic, windowGroup, configInfo, numericDisplayParameters);
        }

        /// <summary>
        /// Asks the user whether the stacked unit stands as it should; false keeps the stack open
        /// for the user to align it.
        /// </summary>
        public static bool DoCustom(CombinedProductSelectionAndDECConfiguration configInfo, AddFormBusinessLogic addFormBusinessLogic,
            BeforeStackingRulesDisplayedParameters parameters, NumericDisplayParameters numericDisplayParameters, bool chooseNumberWideBeforeStackingType)
        {
            return MessageBox.Show(DecGraphicResources.Strings.CustomAlignmentQuestion, configInfo.FormTitle, MessageBoxButton.YesNo, MessageBoxImage.Question)
                == MessageBoxResult.Yes;
        }
    }
}
