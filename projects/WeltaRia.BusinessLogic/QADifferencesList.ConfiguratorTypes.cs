using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>The snapshots as a PK test takes them (WeltaRia.Client's fourteen-argument form); its three flags are not read: the snapshots are the session's.</summary>
        public static List<QASnapshot> BuildSnapshots(AWindowGroup windowGroup, List<QASnapshot> questionSnapshot,
            Dictionary<int, Guid> windowGroupTipToTipDimensionIDs, Dictionary<Guid, Dictionary<int, Guid>> windowSetStaticPropIDs,
            NumericDisplayParameters numericDisplayParameters, Dictionary<Guid, Dictionary<Guid, Guid>> windowSetDimensionCache,
            List<Guid> forceDiffersBreakoutsForQuestions, Dictionary<int, Guid> horizontalMullExtensibleQuestionsCache,
            Dictionary<int, Guid> verticalMullExtensibleQuestionsCache, Dictionary<Guid, Dictionary<Guid, Guid>> wrappingQuestionCache,
            Dictionary<Guid, Dictionary<Guid, Guid>> wrappingCategoryCache, bool flag1, bool flag2, bool flag3)
        {
            return BuildSnapshots(windowGroup, questionSnapshot, windowGroupTipToTipDimensionIDs, windowSetStaticPropIDs, numericDisplayParameters,
                windowSetDimensionCache, forceDiffersBreakoutsForQuestions, horizontalMullExtensibleQuestionsCache, verticalMullExtensibleQuestionsCache,
                wrappingQuestionCache, wrappingCategoryCache);
        }
    }

    /// <summary>
    /// The answers that differ between two snapshot lists of a unit (a PK test's saved answers and those of the
    /// updated PK): a question is matched by the unit's name and its own; one answered otherwise is Changed,
    /// one only in the first list Missing, one only in the second Added.
    /// </summary>
    public class QADifferencesList : List<QADifference>
    {
        /// <summary>Fills the list from the two snapshots; the two flags are not read (nothing in the tree shows what they change).</summary>
        public void Build(List<QASnapshot> first, List<QASnapshot> second, bool flag1, bool flag2)
        {
            Clear();
            var secondByKey = second.GroupBy(Key).ToDictionary(g => g.Key, g => g.First());
            var firstKeys = new HashSet<string>();
            foreach (QASnapshot before in first)
            {
                firstKeys.Add(Key(before));
                QASnapshot after;
                if (!secondByKey.TryGetValue(Key(before), out after))
                    Add(new QADifference { Before = before, ErrorType = "Missing" });
                else if (before.AnswerName != after.AnswerName || before.Value != after.Value)
                    Add(new QADifference { Before = before, After = after, ErrorType = "Changed" });
            }
            foreach (QASnapshot after in second.Where(s => !firstKeys.Contains(Key(s))))
                Add(new QADifference { After = after, ErrorType = "Added" });
        }

        private static string Key(QASnapshot snapshot)
        {
            return snapshot.ObjectName + "|" + snapshot.QuestionName;
        }

        /// <summary>The differences as the PK test's results store them.</summary>
        public HashSet<PKTestingQAError> ConvertToPKTestQAErrors()
        {
            var errors = new HashSet<PKTestingQAError>();
            foreach (QADifference difference in this)
            {
                QASnapshot question = difference.After ?? difference.Before;
                errors.Add(new PKTestingQAError
                {
                    ErrorType = difference.ErrorType,
                    QuestionID = question.QuestionID,
                    QuestionDisplayName = question.QuestionDisplayName,
                    QuestionGroupDisplayName = question.ObjectName,
                    AnswerDisplayName = difference.After?.AnswerDisplayName ?? difference.After?.Value,
                    PreviousAnswerDisplayName = difference.Before?.AnswerDisplayName ?? difference.Before?.Value,
                    AnswerID = difference.After?.AnswerID,
                    PreviousAnswerID = difference.Before?.AnswerID,
                    QuestionType = (int)question.QuestionType,
                    WindowSetID = question.WindowSetID
                });
            }
            return errors;
        }
    }

    /// <summary>One question answered differently in two snapshots (null where a list lacks it).</summary>
    public class QADifference
    {
        public QASnapshot Before { get; set; }
        public QASnapshot After { get; set; }
        public string ErrorType { get; set; }
    }
}
