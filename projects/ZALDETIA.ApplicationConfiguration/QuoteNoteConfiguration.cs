using System;
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Per-note configuration. A note with a null or empty Name is treated as not configured and
    /// reports invisible at every level, whatever its Visibility.
    /// </summary>
    public class QuoteNoteConfiguration
    {
        /// <summary>
        /// Constructor to fill in the note type
        /// </summary>
        /// <param name="NoteType">The note type this configuration object represents</param>
        public QuoteNoteConfiguration(NoteTypes NoteType)
        {
            this.NoteType = NoteType;
            this.Name = null;
            this.Visibility = QuoteNoteVisibility.QuoteAndLineItem;
            // -1 is used as the unset value for both character limits.
            this.MaxCharactersForGeneralNotes = -1;
            this.MaxCharactersForLineItemNotes = -1;
            this.VisibleInTouchQuote = true;
        }

        /// <summary>
        /// The type of note this configuration respresents
        /// </summary>
        public NoteTypes NoteType
        {
            get;
            private set;
        }
        /// <summary>
        /// The name of the note. Should be set in the configure point
        /// </summary>
        public string Name
        {
            get;
            internal set;
        }
        /// <summary>
        /// Gets the visibility of the note
        /// </summary>
        internal QuoteNoteVisibility Visibility
        {
            get;
            set;
        }
        /// <summary>
        /// Gets whether the note should be visible at the quote level
        /// </summary>
        public bool VisibleAtQuoteLevel
        {
            get
            {
                // The Name check gates all three visibility properties, so clearing Name hides the
                // note everywhere.
                bool hasName = this.Name != null && !(this.Name.Length == 0);
                bool visibleAtLevel = false;
                QuoteNoteVisibility quoteNoteVisibility = this.Visibility;

                if (quoteNoteVisibility == QuoteNoteVisibility.QuoteAndLineItem || quoteNoteVisibility == QuoteNoteVisibility.Quote ||
                    quoteNoteVisibility == QuoteNoteVisibility.QuoteAndVerificationTabs || quoteNoteVisibility == QuoteNoteVisibility.AllLocations)
                    visibleAtLevel = true;
                else
                    visibleAtLevel = false;
                return (hasName ? visibleAtLevel : false);
            }
        }
        /// <summary>
        /// Gets whether the note should be visible at the line level
        /// </summary>
        public bool VisibleAtLineItemLevel
        {
            get
            {
                bool hasName = this.Name != null && !(this.Name.Length == 0);
                bool visibleAtLevel = false;
                QuoteNoteVisibility quoteNoteVisibility = this.Visibility;
                if (quoteNoteVisibility == QuoteNoteVisibility.QuoteAndLineItem || quoteNoteVisibility == QuoteNoteVisibility.LineItem ||
                    quoteNoteVisibility == QuoteNoteVisibility.LineItemAndVerificationTab || quoteNoteVisibility == QuoteNoteVisibility.AllLocations)
                    visibleAtLevel = true;
                else
                    visibleAtLevel = false;
                return (hasName ? visibleAtLevel : false);
            }
        }
        /// <summary>
        /// Gets whether the note should be visible at the verification tab level
        /// </summary>
        public bool VisibleAtVerificationTabLevel
        {
            get
            {
                bool hasName = this.Name != null && !(this.Name.Length == 0);
                bool visibleAtLevel = false;
                QuoteNoteVisibility quoteNoteVisibility = this.Visibility;
                // This relies on the numeric order of QuoteNoteVisibility: every value from
                // QuoteAndVerificationTabs through AllLocations counts as visible on the
                // verification tab. Reordering or inserting enum members changes this result.
                if (quoteNoteVisibility >= QuoteNoteVisibility.QuoteAndVerificationTabs && quoteNoteVisibility <= QuoteNoteVisibility.AllLocations)
                    visibleAtLevel = true;
                else
                    visibleAtLevel = false;
                return (hasName ? visibleAtLevel : false);
            }
        }
        /// <summary>
        /// Gets the Edit Security Name for the note
        /// </summary>
        public string EditSecurityName
        {
            get;
            internal set;
        }
        /// <summary>
        /// Gets the maximum number of characters for line item notes
        /// </summary>
        public int MaxCharactersForLineItemNotes
        {
            get;
            internal set;
        }
        /// <summary>
        /// Gets the maximum number of characters for general notes
        /// </summary>
        public int MaxCharactersForGeneralNotes
        {
            get;
            internal set;
        }
        /// <summary>
        /// Gets the whether the note should be visible in touch quote
        /// </summary>
        public bool VisibleInTouchQuote
        {
            get;
            internal set;
        }
    }

    /// <summary>
    /// The list of quote note configurations
    /// </summary>
    public class QuoteNoteConfigList : List<QuoteNoteConfiguration>
    {
        /// <summary>
        /// Initializes the list with the correct number of note configurations
        /// </summary>
        /// <param name="NoteCount">The number of notes supported in the configuration</param>
        public QuoteNoteConfigList(int NoteCount) : base(NoteCount)
        {
            // Only six note types exist, so a NoteCount above 6 throws IndexOutOfRangeException; a
            // count of 0 or less leaves the list empty. Entries are created in order, so index i
            // holds Note(i+1).
            NoteTypes[] noteTypes = new NoteTypes[] { NoteTypes.Note1, NoteTypes.Note2, NoteTypes.Note3, NoteTypes.Note4, 
                NoteTypes.Note5, NoteTypes.Note6 };
            for (int i = 0; i < NoteCount; i++)
            {
                this.Add(new QuoteNoteConfiguration(noteTypes[i]));
            }
        }
    }

    /// <summary>
    /// Defines the runtime information about a note.
    /// (For example - whether it is visible or enabled)
    /// </summary>
    public class NoteRuntimeInformation
    {
        public QuoteNoteConfiguration NoteConfiguration;
        public Boolean IsVisible;
        public Boolean IsEnabled;

        public NoteRuntimeInformation(QuoteNoteConfiguration Config)
        {
            this.NoteConfiguration = Config;
        }
    }
}
