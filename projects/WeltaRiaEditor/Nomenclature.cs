using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    #region" Nomenclature "

    public class Nomenclature
    {
        public int ID = 0;
        public int WindowSetID = 0;
        public NomenclatureRoles Role = NomenclatureRoles.Catalog;
        public int RootNodeID = 0;
        public int SeriesID = 0;
        public string IDAndDisplayName
        {
            // The numeric ID and the display name joined by a hyphen, so ID 12 with name
            // "Casement" gives "12-Casement". This is evaluated on every read.
            get { return ID.ToString() + "-" + this.DisplayName;}
        }
        public string DisplayName = string.Empty;
        public string BackendName = string.Empty;
    }

    public class NomenclatureVersion
    {
        public int ID = 0;
        public string DisplayName = string.Empty;
        public string BackendName = string.Empty;
        public DateTime EffectiveDate = DateTime.MinValue;
        public Nomenclature NomenclatureDetails = new Nomenclature();
    }

    public class NomenclatureRuleList : List<NomenclatureRule>
    {
        public NomenclatureRule FindByID(int ruleID)
        {
            foreach (NomenclatureRule rule in this)
            {
                // Returns the first rule with a matching ID, or null if there is none.
                if (rule.ID.Equals(ruleID))
                    return rule;
            }
            return null;
        }
    }

    public class NomenclatureRule
    {
        public enum DirtyStatus
        {
            None = 0,
            Light = 1,
            Heavy = 2
        }

        public int ID = 0;
        public int RuleOrder = 0;

        public string NomenclatureQuestionBackendName;
        public string NomenclatureQuestionDisplayName;
        public int NomenclatureQuestionOrder = 0;

        public Guid NomenclatureQuestionID = Guid.Empty;

        public string NomenclatureAnswerBackendName;
        public string NomenclatureAnswerDisplayName;
        public int NomenclatureAnswerOrder = 0;

        public Guid NomenclatureAnswerID = Guid.Empty;
        public DirtyStatus Dirty = DirtyStatus.None;

        public TemplateList MappedTemplates = new TemplateList();
        public WindowSetList MappedWindowSets = new WindowSetList();
        public FullQuestionList MappedQuestions = new FullQuestionList();
        public int NomenclatureVersionID = 0;
        public bool Valid = true;  // default to true


        public bool IsCoveredBy(NomenclatureRule coveringRule)
        {

            // A rule can only cover another rule with the same nomenclature question and answer
            // GUIDs. coveringRule must not be null.
            if (this.NomenclatureQuestionID != coveringRule.NomenclatureQuestionID)
                return false;

            if (this.NomenclatureAnswerID != coveringRule.NomenclatureAnswerID)
                return false;

            // PGCN-379 require matching types of things, or no things
            if(this.MappedWindowSets.Count > 0 && coveringRule.MappedTemplates.Count > 0) { return false;  }
            // Window sets and templates may not be mixed between the two rules, and a covering
            // rule that maps a kind of item this rule lacks does not cover it. Two rules that both
            // map nothing pass these checks.
            if (this.MappedTemplates.Count > 0 && coveringRule.MappedWindowSets.Count > 0) { return false; }
            if (this.MappedWindowSets.Count == 0 && coveringRule.MappedWindowSets.Count > 0) { return false; }
            if (this.MappedTemplates.Count == 0 && coveringRule.MappedTemplates.Count > 0) { return false; }

            // need to check windowsets
            if (coveringRule.MappedWindowSets.Count > 0)
            {
                // Every window set of this rule must appear in the covering rule, matched by
                // WindowSetID.
                foreach (WindowSet oWS in this.MappedWindowSets)
                {
                    if (!coveringRule.MappedWindowSets.Exists(x => x.WindowSetID == oWS.WindowSetID))
                        return false;
                }
            }

            // need to check templates
            if (coveringRule.MappedTemplates.Count > 0)
            {
                // Templates must match on both ID and Type, because an ID alone is not enough to
                // identify a template.
                foreach (Template oT in this.MappedTemplates)
                {
                    if (!coveringRule.MappedTemplates.Any(x => x.ID == oT.ID && x.Type == oT.Type))
                        return false;
                }
            }

            // PGCN-379 require matching types of things, or no things
            if (this.MappedQuestions.Count == 0 && coveringRule.MappedQuestions.Count > 0) { return false;  }
            // Mapped questions are checked from the covering rule's side. Each of its questions
            // must exist here (matched by level, group and ID), and every answer this rule has on
            // that question must also be present on the covering rule's question.
            if (coveringRule.MappedQuestions.Count > 0)
            {
                foreach (FullQuestion q in coveringRule.MappedQuestions)
                {
                    // grab matching question from our questionset
                    FullQuestion oQ = this.MappedQuestions.FindByLevelAndIDs(q);

                    // no matching question means not covered
                    if (oQ == null)
                        return false;

                    // check all answers in our covering rule question
                    foreach (FullAnswer a in oQ.Answers)
                    {
                        // no matching key means not covered
                        if (q.Answers.FindByID(a.AnswerID) == null)
                            return false;
                    }
                }
            }

            // everything is covered
            return true;

        }  // end IsCoveredBy      

    }

    public class NomenclatureRuleCompare : IComparer<NomenclatureRule>
    {

        public int Compare(NomenclatureRule x, NomenclatureRule y)
        {
            // Sorts ascending by RuleOrder, with equal orders counted as ties. x and y must not be
            // null.
            if (x.RuleOrder > y.RuleOrder)
                return 1;
            else if (x.RuleOrder == y.RuleOrder)
                return 0;
            else
                return -1;
        }

    }

    #endregion

    /// <summary>
    /// A list of FullQuestion objects.
    /// </summary>
    public class FullQuestionList : List<FullQuestion>
    {
        public FullQuestionList() : base() { }
        public FullQuestionList(int capacity) : base(capacity) { }
        public FullQuestionList(IEnumerable<FullQuestion> collection) : base(collection) { }

        /// <summary>
        /// Returns true if any question in this list is a Window Set Level question.
        /// </summary>
        public bool ContainsLayoutQuestion()
        {
            foreach (FullQuestion question in this)
            {
                // Level is compared by reference with the WindowSetLayoutQuestions instance.
                if (question.Level == QuestionLevel.WindowSetLayoutQuestions)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true if any question in this list is not a Window Set Level question.
        /// </summary>
        public bool ContainsNonLayoutQuestion()
        {
            foreach (FullQuestion question in this)
            {
                // Any question with a null level counts as a non-layout question.
                if (question.Level != QuestionLevel.WindowSetLayoutQuestions)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Should be called when all of the records in this group are saved to
        /// the database.
        /// </summary>
        public void SaveSucceeded()
        {
            foreach (FullQuestion question in this)
                question.SaveSucceeded();
        }

        /// <summary>
        /// Returns the FullQuestion for a specific question or null if this
        /// list does not contain that question.
        /// </summary>
        public FullQuestion FindByID(Guid ID)
        {
            foreach (FullQuestion question in this)
            {
                // Returns the first question with this GUID, or null.
                if (question.QuestionID.CompareTo(ID) == 0)
                    return question;
            }
            return null;
        }
        /// <summary>
        /// Returns the FullQuestion for a specific question or null if this
        /// list does not contain that question.
        /// </summary>
        public FullQuestion FindByID(int ID)
        {
            foreach (FullQuestion question in this)
            {
                // Matches on the integer ID. Questions left at the default 0 all match ID 0, and
                // the first of them is returned.
                if (question.QuestionIntID == ID)
                    return question;
            }
            return null;
        }

        public FullQuestion FindByLevelAndIDs(FullQuestion question)
        {
            foreach (FullQuestion q in this)
            {
                // Identity is level, group and GUID together, so the same question GUID under a
                // different level or group does not match.
                if (FullQuestion.SameQuestion(question, q))
                    return q;
            }
            return null;
        }

        /// <summary>
        /// Returns a FullQuestionList containing questions which match the
        /// given GroupID key
        /// </summary>
        public FullQuestionList SubsetByGroup(Guid GroupID)
        {
            FullQuestionList SubList = new FullQuestionList();
            foreach (FullQuestion question in this)
            {
                if (question.GroupID == GroupID)
                    SubList.Add(question);
            }
            return SubList;
        }

        /// <summary>
        /// Returns all of the answers associated with all questions in this list.
        /// </summary>
        public FullAnswerList GetAllAnswers()
        {
            FullAnswerList allAnswers = new FullAnswerList();
            foreach (FullQuestion question in this)
            {
                if (question.Answers != null)
                {
                    foreach (FullAnswer answer in question.Answers)
                    {
                        // Contains uses reference equality unless FullAnswer overrides Equals, so
                        // only the same answer object shared between questions is dropped.
                        if (!allAnswers.Contains(answer))
                            allAnswers.Add(answer);
                    }
                }
            }
            return allAnswers;
        }

        /// <summary>
        /// Returns all of the assignments associated with all questions in this list.
        /// </summary>
        public QuestionAssignmentList GetAllAssignments()
        {
            QuestionAssignmentList allAssignments = new QuestionAssignmentList();
            foreach (FullQuestion question in this)
            {
                if (question.Assignments!=null)
                    allAssignments.AddRange(question.Assignments);
            }
            return allAssignments;
        }

        /// <summary>
        /// Resets the order of all questions to be 100, 200, 300,
        /// 400...
        /// </summary>
        public void ResetOrder()
        {
            int order = 100;
            foreach (FullQuestion question in this)
            {
                // Orders become 100, 200, 300… in list position, and every question whose order
                // changes is marked dirty.
                question.QuestionOrder = order;
                order += 100;
            }
        }
        /// <summary>
        /// Updates the order field of each question in this list
        /// by checking the order and re-ordering all records sequentially.
        /// This should be used as a last resort because it changes the
        /// order field of all records in the list.  This method might
        /// be used after records are added to this list through the UI,
        /// but it makes sense to use one of the methods that makes the
        /// order field make sense anyway (like where the new record is
        /// supplied a Record from Cue object).
        /// </summary>
        public void UpdateOrder()
        {
            // prevent an exception where questionlist contains no records
            if (this.Count < 1) return;

            // build an array of all existing order values
            int[] orderArray = new int[this.Count];
            // Orders are read in list position order. The helper returns one value per position,
            // and the values are written back through the setter.
            for (int iter = 0; iter < this.Count; iter++)
                orderArray[iter] = this[iter].QuestionOrder;

            // hand off the re-ordering task to a static utility-method
            orderArray = FullAnswerList.UpdateOrderFields(orderArray);

            // resubmit back to the objects for set
            for (int iter = 0; iter < this.Count; iter++)
                this[iter].QuestionOrder = orderArray[iter];
        }

    }  // end FullQuestionList

}  // end namespace
