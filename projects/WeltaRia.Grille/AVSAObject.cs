using System.Collections;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// What the program hands every PK script object (window set, window, grille, wrapping,
    /// parametric, library, mull group): the brand's data access, the PK library, the settings,
    /// user and client it runs for, and the property bag the objects share; and the answering of
    /// their questions and dimensions, which records who answered.
    /// </summary>
    public abstract partial class AVSAObject
    {
        public WeltaRia.Data.IDataAccess DataAccess { get; set; }
        public AVSALibrary LibraryObject { get; set; }
        public bool DebugMode { get; set; }
        public bool RemoteMode { get; set; }
        public WeltaRia.Data.ConfigNameValue ConfigNameValues { get; set; }
        public string UserSecurityXML { get; set; }
        public ZALDETIA.User.clsUser UserObject { get; set; }
        public ClientInfo clientInfo { get; set; }
        public ParadigmPerformanceList paradigmPerformanceList { get; set; }
        public Hashtable PropertyBag { get; set; }
        public ParadigmPlusAppConfig ParadigmPlusAppConfig { get; set; }

        /// <summary>The settings, typed (ParadigmPlusAppConfig as the program sets it).</summary>
        public ParadigmPlusAppConfig ParadigmPlusAppConfigTyped
        {
            get { return ParadigmPlusAppConfig; }
        }

        /// <summary>The settings under WeltaRia.Client's name for them.</summary>
        public ParadigmPlusAppConfig SeldaVexAppConfig
        {
            get { return ParadigmPlusAppConfig; }
        }

        /// <summary>Answers a dimension of the window set and records who answered it.</summary>
        public virtual void TrackDimensionChange(Dimension dimension, Answer answer, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            dimension.SetCurrentAnswerAndAnsweredBy(answer, answeredBy);
        }
        /// <summary>Sets up what the PK window set reads from the database; a PK class adds its own.</summary>
        public virtual void TrackDimensionChange(Dimension dimension, string value, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            Answer answer = dimension.Answers.Find(a => a.BackendName == value);
            if (answer != null)
            {
                dimension.SetCurrentAnswerAndAnsweredBy(answer, answeredBy);
                return;
            }
            float number;
            if (float.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out number))
            {
                dimension.SetValueAndAnsweredBy(number, answeredBy);
            }
        }
        public virtual void TrackDimensionChange(Dimension dimension, float value, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            dimension.SetValueAndAnsweredBy(value, answeredBy);
        }
        /// <summary>Answers a question with a value and records who answered it.</summary>
        public virtual void TrackQuestionChange(Question question, float value, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            question.CurrentFloatValue = value;
            question.AnsweredBy = answeredBy;
        }
        /// <summary>Answers a question with the answer of that backend name, or with the text as its value.</summary>
        public virtual void TrackQuestionChange(Question question, string value, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            Answer answer = question.Answers.Find(a => a.BackendName == value);
            if (answer != null)
            {
                question.CurrentAnswer = answer;
            }
            else
            {
                question.CurrentStringValue = value;
            }
            question.AnsweredBy = answeredBy;
        }
        public virtual void TrackQuestionChange(Question question, Answer answer, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            question.CurrentAnswer = answer;
            question.AnsweredBy = answeredBy;
        }

        /// <summary>A pricing attribute of the object's data access (see IDataAccess.LookupPricingAttr).</summary>
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2)
        {
            return DataAccess.LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2);
        }

        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook)
        {
            return DataAccess.LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, priceBook);
        }

        /// <summary>A pricing dimension of the object's data access (see IDataAccess.LookupPricingDim).</summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode, int priceBook)
        {
            return DataAccess.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode)
        {
            return DataAccess.LookupDimAttr(Code, Group, Width, Height, ref ReturnCode);
        }

        /// <summary>The attribute of a dimension table row for a width alone (a height of 0).</summary>
        public string LookupDimAttr(string Code, string Group, float Width)
        {
            WeltaRia.Data.PricingReturnCodes ReturnCode = default(WeltaRia.Data.PricingReturnCodes);
            return LookupDimAttr(Code, Group, Width, 0, ref ReturnCode);
        }

        /// <summary>An attribute of table Group, found by its three keys.</summary>
        public string LookupAttribute(string Group, string Attr1, string Attr2, string Attr3)
        {
            return DataAccess.LookupAttribute(Attr1, Attr2, Attr3, Group);
        }

        /// <summary>The attribute row value of a numbered attribute group.</summary>
        public string LookupAttribute(int Group, string Attr1, string Attr2, string Attr3)
        {
            return LookupAttribute(Group.ToString(), Attr1, Attr2, Attr3);
        }

        public int GetLeadTimeCodeValue(string LeadTimeCode)
        {
            return DataAccess.GetLeadTimeCodeValue(LeadTimeCode);
        }
    }
}
