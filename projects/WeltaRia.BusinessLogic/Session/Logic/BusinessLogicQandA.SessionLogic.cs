using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The Q&amp;A logic the configuration session (WeltaRia.BusinessLogic) calls: its selected objects and questions.</summary>
    public partial class BusinessLogicQandA
    {
        /// <summary>The unique identifier of the product selection section's top question (the product tree's root).</summary>
        public static readonly Guid TOP_LEVEL_PRODUCT_SELECTION_QUESTION_ID = new Guid("6f1c2a4e-0d3b-4c8e-9a57-2b1e8d4f7c30");

        /// <summary>The IDs of a unit's sub units, theirs included, depth first.</summary>
        public static List<Guid> GetSubUnitIDs(AWindow window)
        {
            var ids = new List<Guid>();
            foreach (AWindow subUnit in window.SubUnits)
            {
                ids.Add(subUnit.ID);
                ids.AddRange(GetSubUnitIDs(subUnit));
            }

            return ids;
        }

        /// <summary>The first question of that class in the sections, sub questions included; null when there is none.</summary>
        public static QuestionInformation CheckForQuestion(List<QuestionSectionInformation> sections, QuestionClass questionClass)
        {
            foreach (var question in QuestionSectionInformation.EnumerateQuestions(sections))
            {
                var found = FindQuestion(question, questionClass);
                if (found != null)
                {
                    return found;
                }
            }

            return null;
        }

        private static QuestionInformation FindQuestion(QuestionInformation question, QuestionClass questionClass)
        {
            if (question.QuestionClass == questionClass)
            {
                return question;
            }

            if (question.SubQuestions != null)
            {
                foreach (var sub in question.SubQuestions)
                {
                    var found = FindQuestion(sub, questionClass);
                    if (found != null)
                    {
                        return found;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// The windows, window sets and vertical and horizontal mulls the questions are for: all of
        /// the group's, or, for selected units, the windows (sub units included) and mulls whose IDs
        /// are selected and the window sets that hold those windows.
        /// </summary>
        public static void DetermineSelectedObjects(bool selectedQandAForUnits, AWindowGroup windowGroup, List<Guid> selectedUnits,
            out List<Guid> windowIDs, out List<Guid> windowsetIDs, out WindowList windows,
            out List<Guid> verticalMullIDs, out MullList verticalMulls,
            out List<Guid> horizontalMullIDs, out MullList horizontalMulls)
        {
            windowIDs = new List<Guid>();
            windowsetIDs = new List<Guid>();
            windows = new WindowList();
            verticalMullIDs = new List<Guid>();
            verticalMulls = new MullList();
            horizontalMullIDs = new List<Guid>();
            horizontalMulls = new MullList();

            var mulls = new List<Mull>(windowGroup.mulls);
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                var windowsetSelected = false;
                foreach (AWindow window in EnumerateThroughUnits(windowset, selectedQandAForUnits))
                {
                    if (!selectedQandAForUnits || selectedUnits.Contains(window.ID))
                    {
                        windowIDs.Add(window.ID);
                        windows.Add(window);
                        windowsetSelected = true;
                    }
                }

                if (windowsetSelected || !selectedQandAForUnits)
                {
                    windowsetIDs.Add(windowset.ID);
                }

                mulls.AddRange(windowset.mulls);
            }

            foreach (var mull in mulls)
            {
                if (selectedQandAForUnits && !selectedUnits.Contains(mull.MullID))
                {
                    continue;
                }

                if (mull.Orientation == MullOrientations.Vertical)
                {
                    verticalMullIDs.Add(mull.MullID);
                    verticalMulls.Add(mull);
                }
                else if (mull.Orientation == MullOrientations.Horizontal)
                {
                    horizontalMullIDs.Add(mull.MullID);
                    horizontalMulls.Add(mull);
                }
            }
        }
    }
}
