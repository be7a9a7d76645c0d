using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>
    /// Represents a unique glass definition for an entry door product.
    /// </summary>
    public class EntryDoorGlassDefinition
    {
        #region public properties

        /// <summary>
        /// Defaults to -1 through the parameterless constructor.
        /// </summary>
        public int ID { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Marked as an error: any use of it fails to compile.
        /// </summary>
        [Obsolete("The Valid flag was never implemented and no longer exists in the database.", true)]
        public bool Valid { get; set; }

        public bool GlassObject { get; set; }

        public EntryDoorGlassDefinitionImageList Images { get; set; }

        public GenericQuestionToAnswerList QuestionsAnswers { get; set; }

        #endregion public properties

        #region constructors

        /// <summary>
        /// Starts with ID -1, an empty name, and empty image and question-answer lists.
        /// </summary>
        public EntryDoorGlassDefinition()
            : this(-1, string.Empty)
        {
        }

        [Obsolete("The Valid flag was never implemented and no longer exists in the database.", true)]
        public EntryDoorGlassDefinition(int iID, string sName, bool bValid)
            : this(iID, sName)
        {
        }

        public EntryDoorGlassDefinition(int id, string name)
        {
            ID = id;
            Name = name;
            Images = new EntryDoorGlassDefinitionImageList();
            QuestionsAnswers = new GenericQuestionToAnswerList();
            GlassObject = false;
        }

        #endregion constructors

        /// <summary>
        /// Returns a deep copy of this item.
        /// </summary>
        public EntryDoorGlassDefinition Clone()
        {
            // Images and question answers are cloned through their own Clone methods, so the copy
            // never shares these lists. Name is a string and is simply reassigned.
            return new EntryDoorGlassDefinition()
                       {
                           ID = ID,
                           Images = Images.Clone(),
                           Name = Name,
                           QuestionsAnswers = QuestionsAnswers.Clone(),
                           GlassObject = GlassObject
                       };
        }

        /// <summary>
        /// Returns the name as the display value.
        /// </summary>
        public override string ToString()
        {
            // May return null if Name has been set to null.
            return Name;
        }
    }

    /// <summary>
    /// Helper class for caching common Linq queries against an EntryDoorGlassDefinitionList.
    /// </summary>
    public class EntryDoorGlassDefinitionListIndex
    {
        /// <summary>
        /// Cached version of GetByQuestionAnswer.
        /// </summary>
        private Dictionary<GenericQuestionToAnswer, EntryDoorGlassDefinitionList>
            m_oGetByQuestionAnswerCache;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="glassDefinitions">The glass definitions to index.</param>
        public EntryDoorGlassDefinitionListIndex(EntryDoorGlassDefinitionList glassDefinitions)
        {
            // Built once from the list passed in. Later changes to that list or to its definitions
            // are not reflected in the index.
            m_oGetByQuestionAnswerCache =
                new Dictionary<GenericQuestionToAnswer, EntryDoorGlassDefinitionList>();

            foreach (EntryDoorGlassDefinition oGlass in glassDefinitions)
            {
                // Definitions are grouped by GenericQuestionToAnswer keys, using that type's
                // equality. A definition that lists the same pair twice is added to that group
                // twice.
                foreach (GenericQuestionToAnswer oQnA in oGlass.QuestionsAnswers)
                {
                    EntryDoorGlassDefinitionList oGlasses;
                    if (!m_oGetByQuestionAnswerCache.TryGetValue(oQnA, out oGlasses))
                    {
                        oGlasses = new EntryDoorGlassDefinitionList();
                        m_oGetByQuestionAnswerCache.Add(oQnA, oGlasses);
                    }
                    oGlasses.Add(oGlass);
                }
            }
        }

        /// <summary>
        /// Returns a list of EntryDoorGlassDefinitions with the given
        /// question ID and answer ID.
        /// </summary>
        /// <param name="QuestionID">The question ID to search for.</param>
        /// <param name="AnswerID">The answer ID to search for.</param>
        /// <returns>A list of EntryDoorGlassDefinitions.</returns>
        public EntryDoorGlassDefinitionList GetByQuestionAnswer(Guid QuestionID, Guid AnswerID)
        {
            // Lookups on an unknown pair, or on an empty index, return a new empty list. Otherwise
            // the cached list itself is returned, so changes made by a caller alter the index.
            EntryDoorGlassDefinitionList oResult = null;

            if (m_oGetByQuestionAnswerCache.Count > 0)
            {
                GenericQuestionToAnswer oQnA = new GenericQuestionToAnswer(QuestionID, AnswerID);
                if (!m_oGetByQuestionAnswerCache.TryGetValue(oQnA, out oResult))
                {
                    oResult = new EntryDoorGlassDefinitionList();
                }
            }
            else
            {
                oResult = new EntryDoorGlassDefinitionList();
            }

            return oResult;
        }
    }

    /// <summary>
    /// A list of EntryDoorGlassDefinition.
    /// </summary>
    public class EntryDoorGlassDefinitionList : List<EntryDoorGlassDefinition>
    {
        public EntryDoorGlassDefinitionList()
            : base()
        {
        }

        public EntryDoorGlassDefinitionList(int capacity)
            : base(capacity)
        {
        }

        public EntryDoorGlassDefinitionList(IEnumerable<EntryDoorGlassDefinition> collection) : base(collection)
        {
        }

        /// <summary>
        /// Returns a deep copy of this item.
        /// </summary>
        public EntryDoorGlassDefinitionList Clone()
        {
            return new EntryDoorGlassDefinitionList(from next in this select next.Clone());
        }

        /// <summary>
        /// Returns a list of the available answer IDs for a question.
        /// </summary>
        public List<Guid> GetAnswersForQuestion(Guid questionID)
        {
            // Returns distinct answer IDs in order of first appearance. List.Contains makes this
            // quadratic in the number of answers.
            List<Guid> oResult = new List<Guid>();

            foreach (EntryDoorGlassDefinition oGlass in this)
            {
                foreach (GenericQuestionToAnswer oQnA in oGlass.QuestionsAnswers.GetByQuestion(questionID))
                {
                    if (!oResult.Contains(oQnA.AnswerID))
                        oResult.Add(oQnA.AnswerID);
                }
            }

            return oResult;
        }

        /// <summary>
        /// Uncached scan of the list. Unlike the index, this returns each matching definition once.
        /// </summary>
        public EntryDoorGlassDefinitionList GetByQuestionAnswer(
            Guid QuestionID, Guid AnswerID)
        {
            EntryDoorGlassDefinitionList oResult = new EntryDoorGlassDefinitionList();

            foreach (EntryDoorGlassDefinition oGlass in this)
            {
                if (oGlass.QuestionsAnswers.Contains(QuestionID, AnswerID))
                    oResult.Add(oGlass);
            }

            return oResult;
        }
    }

    /// <summary>
    /// Represents an image of a specific size of a unique glass definition for an entry door product.
    /// </summary>
    public class EntryDoorGlassDefinitionImage
    {
        #region public properties

        public int DefinitionID { get; set; }

        public int Index { get; set; }

        public float Width { get; set; }

        public float Height { get; set; }

        public string ImageFileName { get; set; }

        #endregion public properties

        #region constructors

        public EntryDoorGlassDefinitionImage()
            : this(-1, -1, 0, 0, string.Empty)
        {
        }

        public EntryDoorGlassDefinitionImage(int iDefID, int iIndex,
            float fWidth, float fHeight, string sImageFileName)
        {
            DefinitionID = iDefID;
            Index = iIndex;
            Width = fWidth;
            Height = fHeight;
            ImageFileName = sImageFileName;
        }

        #endregion constructors

        /// <summary>
        /// Returns a deep copy of this item.
        /// </summary>
        public EntryDoorGlassDefinitionImage Clone()
        {
            // All members are value types or strings, so a member-wise copy is a full copy.
            return new EntryDoorGlassDefinitionImage()
                       {
                           DefinitionID = DefinitionID,
                           Height = Height,
                           ImageFileName = ImageFileName,
                           Index = Index,
                           Width = Width
                       };
        }

        /// <summary>
        /// Returns the image fila nae as the display value.
        /// </summary>
        public override string ToString()
        {
            return ImageFileName;
        }
    }

    /// <summary>
    /// A list of EntryDoorGlassDefinitionImage.
    /// </summary>
    public class EntryDoorGlassDefinitionImageList : List<EntryDoorGlassDefinitionImage>
    {
        #region public methods

        /// <summary>
        /// Returns a deeop copy of this item.
        /// </summary>
        public EntryDoorGlassDefinitionImageList Clone()
        {
            EntryDoorGlassDefinitionImageList oResult = new EntryDoorGlassDefinitionImageList();
            foreach (EntryDoorGlassDefinitionImage next in this)
            {
                oResult.Add(next.Clone());
            }

            return oResult;
        }

        /// <summary>
        /// Returns the matching image.
        /// </summary>
        public EntryDoorGlassDefinitionImage GetImage(float Width, float Height, string ImageFileName)
        {
            foreach (EntryDoorGlassDefinitionImage oResult in this)
            {
                // Width and height are matched with exact float equality, so values that differ
                // only by rounding do not match. The file name is compared ordinally and
                // case-sensitively, and an image with a null file name throws when its size
                // matches.
                if (oResult.Height.Equals(Height))
                {
                    if (oResult.Width.Equals(Width) && oResult.ImageFileName.Equals(ImageFileName))
                    {
                        return oResult;
                    }
                }
            }

            return null;
        }

        #endregion public methods
    }
}
