/*
 * Models an entry door slab definition with a call width and height, an image file and two sets of
 * question-answer pairs, one general and one for glass. A list type filters slabs by those pairs.
 * Clone copies through to new size records and new pair lists, so a copy can be edited on its own.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorSlabDefinition
    {
        public int ID { get; set; }
        public string Name { get; set; }

        [Obsolete("The Valid flag was never implemented and no longer exists in the database.", true)]
        public bool Valid { get; set; }

        public RecordIdAndName CallWidth { get; set; }
        public RecordIdAndName CallHeight { get; set; }
        public string ImageFileName { get; set; }
        public GenericQuestionToAnswerList QuestionsAnswers { get; set; }
        public GenericQuestionToAnswerList GlassQuestionsAnswers { get; set; }

        /// <summary>
        /// Gives fresh empty size records and pair lists, unlike the full constructor, which stores
        /// the references it is handed.
        /// </summary>
        public EntryDoorSlabDefinition()
            : this(-1, string.Empty, new RecordIdAndName(), new RecordIdAndName(), string.Empty, new GenericQuestionToAnswerList(), new GenericQuestionToAnswerList())
        {
        }

        public EntryDoorSlabDefinition(int iID, string sName, RecordIdAndName oCW, RecordIdAndName oCH, string sImageFileName, GenericQuestionToAnswerList lsQA, GenericQuestionToAnswerList lsGlassQA)
        {
            this.ID = iID;
            this.Name = sName;
            this.CallWidth = oCW;
            this.CallHeight = oCH;
            this.ImageFileName = sImageFileName;
            this.QuestionsAnswers = lsQA;
            this.GlassQuestionsAnswers = lsGlassQA;
        }

        /// <summary>
        /// Calls Clone on both size records and both pair lists, so none of them may be null when
        /// cloning.
        /// </summary>
        public EntryDoorSlabDefinition Clone()
        {
            return new EntryDoorSlabDefinition()
            {
                CallHeight = this.CallHeight.Clone(),
                CallWidth = this.CallWidth.Clone(),
                GlassQuestionsAnswers = this.GlassQuestionsAnswers.Clone(),
                ID = this.ID,
                ImageFileName = this.ImageFileName,
                Name = this.Name,
                QuestionsAnswers = this.QuestionsAnswers.Clone()
            };
        }

        public override string ToString()
        {
            return Name;
        }
    }

    public class EntryDoorSlabDefinitionList : List<EntryDoorSlabDefinition>
    {
        public EntryDoorSlabDefinitionList() : base() { }
        public EntryDoorSlabDefinitionList(int capacity) : base(capacity) { }
        public EntryDoorSlabDefinitionList(IEnumerable<EntryDoorSlabDefinition> collection) : base(collection) { }
        
        /// <summary>
        /// Copies each slab with its own Clone, so the new list shares no slab objects with the
        /// source.
        /// </summary>
        public EntryDoorSlabDefinitionList Clone()
        {
            EntryDoorSlabDefinitionList retval = new EntryDoorSlabDefinitionList();
            foreach (EntryDoorSlabDefinition def in this)
            {
                retval.Add(def.Clone());
            }
            return retval;
        }

        /// <summary>
        /// Looks only at QuestionsAnswers, not GlassQuestionsAnswers, and returns each answer ID
        /// once, in order of first appearance.
        /// </summary>
        public List<Guid> GetAnswersForQuestion(Guid QuestionID)
        {
            List<Guid> retval = new List<Guid>();
            foreach (EntryDoorSlabDefinition def in this)
            {
                foreach (GenericQuestionToAnswer gqa in def.QuestionsAnswers.GetByQuestion(QuestionID))
                {
                    if (!retval.Contains(gqa.AnswerID))
                    {
                        retval.Add(gqa.AnswerID);
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Unlike GetAnswersForQuestion, a slab matches here when the pair appears in either the
        /// general list or the glass list.
        /// </summary>
        public EntryDoorSlabDefinitionList GetByQuestionAnswer(Guid QuestionID, Guid AnswerID)
        {
            return new EntryDoorSlabDefinitionList(this.Where(def => def.QuestionsAnswers.Contains(QuestionID, AnswerID) || def.GlassQuestionsAnswers.Contains(QuestionID, AnswerID)));
        }

        /// <summary>
        /// Gathers every glass answer ID across all slabs, whichever question it belongs to, with
        /// duplicates removed.
        /// </summary>
        public List<Guid> GetAvailableGlassAnswers()
        {
            return this.SelectMany(slabDef => slabDef.GlassQuestionsAnswers)
                       .Select(item => item.AnswerID)
                       .Distinct()
                       .ToList();
        }
    }
}
