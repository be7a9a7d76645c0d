/*
 * Models entry door glass definitions with their images and question-answer assignments, plus
 * lists of them and a lookup index. Each type's Clone builds new objects down through the images
 * and the assignment pairs, so a copy can be edited without touching its source. Definitions can
 * be found by a question-answer pair in two ways. One is to scan an EntryDoorGlassDefinitionList.
 * The other is EntryDoorGlassDefinitionListIndex, which groups definitions by pair once when it is
 * built and then answers by dictionary lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorGlassDefinition
    {
        public int ID { get; set; }
        public string Name { get; set; }

        /// <summary>
        /// Marked obsolete with the error flag set to true, so any code that reads or writes it
        /// fails to compile.
        /// </summary>
        [Obsolete("The Valid flag was never implemented and no longer exists in the database.", true)]
        public bool Valid { get; set; }

        public bool GlassObject { get; set; }
        public EntryDoorGlassDefinitionImageList Images { get; set; }
        public GenericQuestionToAnswerList QuestionsAnswers { get; set; }

        public EntryDoorGlassDefinition()
            : this(-1, string.Empty)
        { }

        /// <summary>
        /// Also a compile error to call; bValid is ignored and only the ID and name are passed on.
        /// </summary>
        [Obsolete("The Valid flag was never implemented and no longer exists in the database.", true)]
        public EntryDoorGlassDefinition(int iID, string sName, bool bValid)
            : this(iID, sName)
        { }

        /// <summary>
        /// Starts with empty image and assignment lists, so Images and QuestionsAnswers are
        /// non-null unless later set to null.
        /// </summary>
        public EntryDoorGlassDefinition(int id, string name)
        {
            this.ID = id;
            this.Name = name;
            this.Images = new EntryDoorGlassDefinitionImageList();
            this.QuestionsAnswers = new GenericQuestionToAnswerList();
            this.GlassObject = false;
        }

        public EntryDoorGlassDefinition Clone()
        {
            return new EntryDoorGlassDefinition()
            {
                ID = this.ID,
                Images = this.Images.Clone(),
                Name = this.Name,
                QuestionsAnswers = this.QuestionsAnswers.Clone(),
                GlassObject = this.GlassObject
            };
        }

        public override string ToString()
        {
            return this.Name;
        }
    }

    /// <summary>
    /// Groups definitions by question-answer pair once, at construction, so later changes to the
    /// source list or to a definition's QuestionsAnswers are not reflected. Keys rely on the value
    /// equality of GenericQuestionToAnswer. A definition therefore appears under each distinct pair
    /// it holds, and twice under a pair it holds twice.
    /// </summary>
    public class EntryDoorGlassDefinitionListIndex
    {
        private Dictionary<GenericQuestionToAnswer, EntryDoorGlassDefinitionList> m_oGetByQuestionAnswerCache;

        public EntryDoorGlassDefinitionListIndex(EntryDoorGlassDefinitionList glassDefinitions)
        {
            this.m_oGetByQuestionAnswerCache = new Dictionary<GenericQuestionToAnswer, EntryDoorGlassDefinitionList>();

            foreach (EntryDoorGlassDefinition def in glassDefinitions)
            {
                foreach (GenericQuestionToAnswer assignment in def.QuestionsAnswers)
                {
                    EntryDoorGlassDefinitionList defsForQA = null;
                    if (!m_oGetByQuestionAnswerCache.TryGetValue(assignment, out defsForQA))
                    {
                        defsForQA = new EntryDoorGlassDefinitionList();
                        m_oGetByQuestionAnswerCache.Add(assignment, defsForQA);
                    }
                    defsForQA.Add(def);
                }
            }
        }

        /// <summary>
        /// A hit returns the list stored in the index itself, so adding to or removing from the
        /// result changes later lookups. A miss, or an index built from definitions without any
        /// pairs, returns a new empty list and never null.
        /// </summary>
        public EntryDoorGlassDefinitionList GetByQuestionAnswer(Guid QuestionID, Guid AnswerID)
        {
            EntryDoorGlassDefinitionList retval = null;

            if (this.m_oGetByQuestionAnswerCache.Count > 0)
            {
                GenericQuestionToAnswer questionAnswerToLookup = new GenericQuestionToAnswer(QuestionID, AnswerID);
                if (!m_oGetByQuestionAnswerCache.TryGetValue(questionAnswerToLookup, out retval))
                {
                    retval = new EntryDoorGlassDefinitionList();
                }
            }
            else
            {
                retval = new EntryDoorGlassDefinitionList();
            }

            return retval;
        }
    }

    public class EntryDoorGlassDefinitionList : System.Collections.Generic.List<EntryDoorGlassDefinition>
    {
        public EntryDoorGlassDefinitionList() : base() { }
        public EntryDoorGlassDefinitionList(int capacity) : base(capacity) { }
        public EntryDoorGlassDefinitionList(IEnumerable<EntryDoorGlassDefinition> collection) : base(collection) { }

        public EntryDoorGlassDefinitionList Clone()
        {
            return new EntryDoorGlassDefinitionList(this.Select(next => next.Clone()));
        }

        /// <summary>
        /// Collects the distinct answer IDs given for one question across all definitions, in order
        /// of first appearance. Each check uses List.Contains, so the work grows with the square of
        /// the number of answers.
        /// </summary>
        public List<Guid> GetAnswersForQuestion(Guid questionID)
        {
            List<Guid> retval = new List<Guid>();
            foreach (EntryDoorGlassDefinition def in this)
            {
                foreach (GenericQuestionToAnswer gqa in def.QuestionsAnswers.GetByQuestion(questionID))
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
        /// The linear-scan counterpart of the index lookup; the returned list is new but holds the
        /// same definition objects.
        /// </summary>
        public EntryDoorGlassDefinitionList GetByQuestionAnswer(Guid QuestionID, Guid AnswerID)
        {
            EntryDoorGlassDefinitionList list = new EntryDoorGlassDefinitionList();
            foreach (EntryDoorGlassDefinition d in this)
            {
                if (d.QuestionsAnswers.Contains(QuestionID, AnswerID))
                {
                    list.Add(d);
                }
            }
            return list;
        }
    }

    public class EntryDoorGlassDefinitionImage
    {
        public int DefinitionID { get; set; }
        public int Index { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public string ImageFileName { get; set; }

        public EntryDoorGlassDefinitionImage()
            : this(-1, -1, 0, 0, string.Empty)
        { }

        public EntryDoorGlassDefinitionImage(int iDefID, int iIndex, float fWidth, float fHeight, string sImageFileName)
        {
            this.DefinitionID = iDefID;
            this.Index = iIndex;
            this.Width = fWidth;
            this.Height = fHeight;
            this.ImageFileName = sImageFileName;
        }

        /// <summary>
        /// Every field is a value type or a string, so this copy shares nothing mutable with its
        /// source.
        /// </summary>
        public EntryDoorGlassDefinitionImage Clone()
        {
            return new EntryDoorGlassDefinitionImage()
            {
                DefinitionID = this.DefinitionID,
                Height = this.Height,
                ImageFileName = this.ImageFileName,
                Index = this.Index,
                Width = this.Width
            };
        }

        public override string ToString()
        {
            return this.ImageFileName;
        }
    }

    public class EntryDoorGlassDefinitionImageList : List<EntryDoorGlassDefinitionImage>
    {
        public EntryDoorGlassDefinitionImageList Clone()
        {
            EntryDoorGlassDefinitionImageList retval = new EntryDoorGlassDefinitionImageList();
            foreach (EntryDoorGlassDefinitionImage image in this)
            {
                retval.Add(image.Clone());
            }
            return retval;
        }

        /// <summary>
        /// Matches sizes by exact float equality and the file name by ordinal string equality, and
        /// returns the first match or null. An image whose sizes match must have a non-null
        /// ImageFileName, since it is dereferenced for the name test.
        /// </summary>
        public EntryDoorGlassDefinitionImage GetImage(float Width, float Height, string ImageFileName)
        {
            foreach (EntryDoorGlassDefinitionImage image in this)
            {
                if (image.Height.Equals(Height))
                {
                    if (image.Width.Equals(Width) && image.ImageFileName.Equals(ImageFileName))
                    {
                        return image;
                    }
                }
            }
            return null;
        }
    }
}
