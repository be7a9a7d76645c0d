/*
 * Locates the difference by question, question group and window set, and shows the current and
 * previous answers, each by ID and by display name.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class PKTestingQAError
    {
        public string AnswerDisplayName { get; set; }
        /// <summary>
        /// Nullable, so a snapshot with no answer ID can hold null here.
        /// </summary>
        public Guid? AnswerID { get; set; }
        public string ErrorType { get; set; }
        public string PreviousAnswerDisplayName { get; set; }
        public Guid? PreviousAnswerID { get; set; }
        public string QuestionDisplayName { get; set; }
        public string QuestionGroupDisplayName { get; set; }
        public Guid QuestionID { get; set; }
        public int QuestionType { get; set; }
        public Guid WindowSetID { get; set; }
    }
}
