/*
 * Holds the steps of a step set and the questions available on each step, nested by step ID, then
 * question type, then question ID. Questions are added through the set, which needs the step to be
 * in Steps already. A step's question count is the sum over all its per-type dictionaries, and the
 * set can list its steps by display order.
 */
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{

    public class AvailableStepSetInformation
	{
		public AvailableStepSetInformation() 
		{ 
			this.Steps = new Dictionary<int, AvailableStepInformation>(); 
		}

	    public AvailableStepSetInformation(int id, string displayName)
	        : this()
	    {
	        this.ID = id;
	        this.DisplayName = displayName;
	    }

		public int ID { get; set; }

		public string DisplayName { get; set; }

		/// <summary>
		/// A stepID not found in Steps is ignored without error. A question whose ID already exists
		/// under its type, compared case-insensitively, is also ignored, so the first one added is
		/// kept.
		/// </summary>
		public void AddQuestionToStep(AvailableStepQuestion question, int stepID)
		{
			AvailableStepInformation step = null;
			if (this.Steps.TryGetValue(stepID, out step))
			{
				if (!step.Questions.ContainsKey(question.QuestionType))
				{
					// The per-type dictionary is created on first use with an ordinal
					// case-insensitive comparer, so "Q1" and "q1" count as the same question.
					step.Questions.Add(question.QuestionType, new Dictionary<string, AvailableStepQuestion>(System.StringComparer.OrdinalIgnoreCase));
				}

				if (!step.Questions[question.QuestionType].ContainsKey(question.QuestionID))
				{
					step.Questions[question.QuestionType].Add(question.QuestionID, question);
				}
			}
		}

		/// <summary>
		/// The possile steps available.
		/// </summary>
		public Dictionary<int, AvailableStepInformation> Steps { get; set; }

		public List<AvailableStepInformation> GetSortedSteps()
		{
			// OrderBy is a stable sort, so steps that share a DisplayOrder keep the order in which
			// the dictionary enumerates them.
			return this.Steps.Values.OrderBy(x => x.DisplayOrder).ToList();
		}

        /// <inheritdoc/>
        public override string ToString()
        {
            return this.DisplayName;
        }
	}

	public class AvailableStepInformation
	{
		public AvailableStepInformation()
		{
			this.Questions = new Dictionary<AvailableStepQuestionTypes, Dictionary<string, AvailableStepQuestion>>();
		}

        public AvailableStepInformation(int id, string displayName)
            :this()
        {
            this.ID = id;
            this.DisplayName = displayName;
        }

        public int ID { get; set; }

        public string DisplayName { get; set; }

        public int DisplayOrder { get; set; }

        public Dictionary<AvailableStepQuestionTypes, Dictionary<string, AvailableStepQuestion>> Questions { get; set; }

        public int GetQuestionCount()
		{
			int knt = 0;
			foreach (Dictionary<string, AvailableStepQuestion> questions in this.Questions.Values)
			{
				knt += questions.Count;
			}

			return knt;
		}
	}
}
