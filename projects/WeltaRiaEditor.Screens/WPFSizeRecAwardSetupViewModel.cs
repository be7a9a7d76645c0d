/*
 * Backs a screen for editing standard size recommendation awards. The constructor loads every
 * award from the data layer and creates Save and Revert commands that call back into this object.
 * Each award tracks its own edits through UnsavedChanges. Save writes only changed awards whose
 * name and file path are valid, and Revert undoes only changed ones. Close combines these checks
 * with a dialog service to ask whether to save, discard or stay, and returns whether the window
 * may close.
 */
namespace WeltaRiaEditor
{
    using ZALDETIA.Services;

    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Input;

    public class WPFSizeRecAwardSetupViewModel : INotifyPropertyChanged, INotifyPropertyChanging
    {
        private EditorAppObject m_editorApp;
        private IUIWindowDialogService m_uiDialogService;
        private StandardSizeRecommendationAwardDefinition m_selectedAward;
        /// <summary>
        /// The list filled at construction. Save, Revert and both unsaved-change checks walk it, so
        /// it must be non-null before any of them runs.
        /// </summary>
        private List<StandardSizeRecommendationAwardDefinition> m_awards;

        // SelectedAward is the object bound to the data entry fields for both setting and getting new values.
        // Changes to properties are not pushed to the DataAccess level until a save is triggered.
        public StandardSizeRecommendationAwardDefinition SelectedAward
        {
            get { return m_selectedAward; }
            set
            {
                // This is a reference comparison, so assigning the same object again raises
                // neither event.
                if(m_selectedAward != value)
                {
                    NotifyPropertyChanging("SelectedAward");
                    m_selectedAward = value;
                    NotifyPropertyChanged("SelectedAward");
                }
            }
        }

        public List<StandardSizeRecommendationAwardDefinition> Awards
        {
            get { return m_awards; }
            // Replacing the list raises no PropertyChanged, so bound views keep showing the old
            // list until they read Awards again.
            set
            {
                m_awards = value;
            }
        }

        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        protected void NotifyPropertyChanged(string propertyName)
        {
            // The handler is copied to a local before the null check, so a handler removed between
            // the check and the call cannot cause a null invocation.
            PropertyChangedEventHandler propertyChanged = PropertyChanged;
            if (propertyChanged != null)
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion // INotifyPropertyChanged

        #region INotifyPropertyChanging

        public event PropertyChangingEventHandler PropertyChanging;

        protected void NotifyPropertyChanging(string propertyName)
        {
            PropertyChangingEventHandler propertyChanging = PropertyChanging;
            if (propertyChanging != null)
            {
                propertyChanging(this, new PropertyChangingEventArgs(propertyName));
            }
        }
        #endregion // INotifyPropertyChanging

        #region Initialization
        public WPFSizeRecAwardSetupViewModel(EditorAppObject appObj)
        {
            m_editorApp = appObj;
            m_uiDialogService = new WpfUIWindowDialogService();
            this.SaveCommand = new SaveCommand(this);
            this.RevertCommand = new RevertCommand(this);

            // The awards load after the commands exist, and a load failure throws out of the
            // constructor.
            m_awards = m_editorApp.DataAccess.LoadStandardSizeRecommendationAwards();
        }
        #endregion // Initialization

        #region ICommands

        public ICommand SaveCommand { get; set; }

        public void Save()
        {
            foreach (StandardSizeRecommendationAwardDefinition saward in m_awards)
            {
                // Awards with an invalid name or file path are skipped without notice and stay
                // marked unsaved. SaveChanges runs only when the data layer reports success, so a
                // rejected award also stays unsaved.
                if (saward.UnsavedChanges && saward.NameValidForSaving && saward.FilePathValidforSaving)
                {
                    if (m_editorApp.DataAccess.SaveStandardSizeRecommendationAward(saward))
                    {
                        saward.SaveChanges();
                    }
                }
            }
        }

        // This is used to determine whether we should prompt the user when any action is performed
        public bool HasUnsavedChanges()
        {
            // The loop stops at the first changed award, because one is enough to answer true.
            bool hasUnsaved = false;
            foreach (StandardSizeRecommendationAwardDefinition award in m_awards)
            {
                if (award.UnsavedChanges)
                {
                    hasUnsaved = true;
                    break;
                }
            }
            return hasUnsaved;
        }

        public bool IsValidToSave()
        {
            // True only if at least one award changed and every changed award is valid. With two
            // changed awards, one with a bad name, the result is false. With no changes the result
            // is also false, even though nothing is invalid.
            bool valid = true;
            bool unsavedChanges = false;
            foreach(StandardSizeRecommendationAwardDefinition award in m_awards)
            {
                if(award.UnsavedChanges)
                {
                    unsavedChanges = true;
                    if (!award.NameValidForSaving || !award.FilePathValidforSaving)
                    {
                        valid = false;
                        break;
                    }
                }
            }
            return valid && unsavedChanges;
        }

        public ICommand RevertCommand { get; set; }

        public void Revert()
        {
            foreach(StandardSizeRecommendationAwardDefinition saward in m_awards)
            {
                if(saward.UnsavedChanges)
                {
                    saward.RevertChanges();
                }
            }
        }
        #endregion // ICommands

        public bool Close()
        {
            // With no unsaved changes the window closes at once. Valid changes get a three-button
            // prompt. Invalid changes get a prompt without Save, because they could not be
            // written.
            bool shouldClose = true;
            if (this.HasUnsavedChanges())
            {
                if (this.IsValidToSave())
                {
                    WPFWindowDialogViewModel dialogDetails = new WPFWindowDialogViewModel()
                    {
                        CancelButtonName = "Cancel",
                        NegativeButtonName = "Don't Save",
                        PositiveButtonName = "Save",
                        ShowCancelButton = true,
                        ShowNegativeButton = true,
                        ShowPositiveButton = true,
                        Text = "There are unsaved changes. Would you like to save?"
                    };
                    bool? shouldSaveResult = m_uiDialogService.ShowDialog("Unsaved Changes", dialogDetails);
                    // A null result is treated as cancel and keeps the window open. False ("Don't
                    // Save") closes the window without reverting the edits.
                    if (shouldSaveResult == null)
                    {
                        shouldClose = false;
                    }
                    else if ((bool)shouldSaveResult)
                    {
                        // shouldClose stays true after Save, so the window closes even if the data
                        // layer rejected some awards.
                        this.Save();
                    }
                }
                else
                {
                    WPFWindowDialogViewModel dialogDetails = new WPFWindowDialogViewModel()
                    {
                        CancelButtonName = "Cancel",
                        NegativeButtonName = "Don't Save",
                        ShowCancelButton = true,
                        ShowNegativeButton = true,
                        Text = "There are unsaved changes which cannot be saved to the database. Would you like to exit without saving?"
                    };
                    bool? shouldCloseResult = m_uiDialogService.ShowDialog("Invalid Unsaved Changes", dialogDetails);
                    // Only a null result keeps the window open. Any other answer closes it and
                    // leaves the invalid edits unsaved.
                    if (shouldCloseResult == null)
                    {
                        shouldClose = false;
                    }
                }
            }
            return shouldClose;
        }
    }
}
