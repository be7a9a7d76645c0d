/*
 * Carries one entry door question's ID, category and MainGlass flag; the constructor sets all
 * three, and each stays settable afterwards.
 */
using System;

namespace WeltaRia
{
    /// <summary>A question assigned to an entry door group.</summary>
    public class EntryDoorQuestion
    {

        public Guid Id { get; set; }

        public EntryDoorQuestionCategories Category { get; set; }

        public bool MainGlass { get; set; }

        public EntryDoorQuestion(Guid id, EntryDoorQuestionCategories category, bool mainGlass)
        {
            Id = id;
            Category = category;
            MainGlass = mainGlass;
        }
    }
}
