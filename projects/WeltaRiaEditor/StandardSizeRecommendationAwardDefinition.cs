/*
 * Tracks an editable award definition whose name, file path and used flag can be changed, reverted
 * to their last saved values, or committed as new saved values. Each setter raises
 * PropertyChanging before the update and PropertyChanged after it. It also keeps a per-property
 * changed flag against a saved copy and re-announces UnsavedChanges, whose value is derived from
 * those three flags. RevertChanges pushes the saved values back through the setters, while
 * SaveChanges copies the current values into the saved fields. Both then clear every flag.
 */
using System.ComponentModel;
using CommonLibrary;

namespace WeltaRiaEditor
{
    public class StandardSizeRecommendationAwardDefinition : INotifyPropertyChanged, INotifyPropertyChanging
    {
        int m_id;
        StandardSizeRecommendationAwardTypes m_type;

        string m_name;
        string m_filepath;
        bool m_isUsed;

        /// <summary>
        /// Baseline values that the setters compare against and that RevertChanges restores.
        /// </summary>
        string m_savedName;
        string m_savedFilePath;
        bool m_savedIsUsed;

        /// <summary>
        /// Each flag is true while its property differs from its saved value. UnsavedChanges ORs
        /// them together.
        /// </summary>
        bool m_changedName;
        bool m_changedFilePath;
        bool m_changedIsUsed;

        public string FilePath
        {
            get { return m_filepath; }
            set
            {
                if (m_filepath != value)
                {
                    NotifyPropertyChanging("FilePath");

                    // Returning to the saved value clears this property's flag. The first move
                    // away from it copies the current value into the saved field and sets the
                    // flag, and later edits leave the saved copy alone.
                    if (value == m_savedFilePath)
                    {
                        // The chained assignment sets the flag first, so the UnsavedChanges
                        // notification fires after the flag is already updated.
                        this.UnsavedChanges = m_changedFilePath = false;
                    }
                    else if (!m_changedFilePath)
                    {
                        m_savedFilePath = m_filepath;
                        this.UnsavedChanges = m_changedFilePath = true;
                    }

                    m_filepath = value;

                    NotifyPropertyChanged("FilePath");
                    // Saving validity depends on the path, so bound validation is refreshed along
                    // with it.
                    NotifyPropertyChanged("FilePathValidforSaving");
                }
            }
        }

        public string Name
        {
            get { return m_name; }
            set
            {
                if (m_name != value)
                {
                    NotifyPropertyChanging("Name");

                    // Example: with saved "A", setting "B" keeps "A" as saved and sets the flag.
                    // Setting "C" leaves the saved copy as "A" because the flag is already set.
                    // Setting "A" again matches the saved value and clears the flag.
                    if (value == m_savedName)
                    {
                        this.UnsavedChanges = m_changedName = false;
                    }
                    else if (!m_changedName)
                    {
                        m_savedName = m_name;
                        this.UnsavedChanges = m_changedName = true;
                    }

                    m_name = value;

                    NotifyPropertyChanged("Name");
                    NotifyPropertyChanged("NameValidForSaving");
                }
            }
        }

        public bool IsUsed
        {
            get { return m_isUsed; }
            set
            {
                if (m_isUsed != value)
                {
                    NotifyPropertyChanging("IsUsed");

                    if (value == m_savedIsUsed)
                    {
                        this.UnsavedChanges = m_changedIsUsed = false;
                    }
                    else if (!m_changedIsUsed)
                    {
                        m_savedIsUsed = m_isUsed;
                        this.UnsavedChanges = m_changedIsUsed = true;
                    }

                    m_isUsed = value;

                    NotifyPropertyChanged("IsUsed");
                }
            }
        }

        /// <summary>
        /// Any type other than BestFit or BestPrice yields "Other". This includes an int from the
        /// constructor that matches no enum member.
        /// </summary>
        public string AwardType
        {
            get
            {
                string s="Other";
                switch (m_type)
                {
                    case (StandardSizeRecommendationAwardTypes.BestFit):
                        s="Best Fit";
                        break;
                    case (StandardSizeRecommendationAwardTypes.BestPrice):
                        s="Best Price";
                        break;
                }
                return s;
            }
        }

        public bool UnsavedChanges
        {
            get { return m_changedName || m_changedFilePath || m_changedIsUsed; }
            // The assigned value is ignored. The setter only raises the change events, and readers
            // get the value recomputed from the three flags.
            set
            {
                NotifyPropertyChanging("UnsavedChanges");
                NotifyPropertyChanged("UnsavedChanges");
            }
        }

        public bool NameValidForSaving
        {
            get
            {
                return (m_name.Length > 0 && m_name.Length <= 50);
            }
        }

        /// <summary>
        /// An empty path counts as valid; only paths longer than 100 characters fail.
        /// </summary>
        public bool FilePathValidforSaving
        {
            get
            {
                return (m_filepath.Length <= 100);
            }
        }

        public int ID
        {
            get { return m_id; }
        }

        public StandardSizeRecommendationAwardDefinition(int id, string name, string filepath, int type, bool isUsed)
        {
            m_id = id;
            // Current and saved values start equal, so a fresh object reports no unsaved changes.
            m_savedName = m_name = name;
            m_savedFilePath = m_filepath = filepath;
            m_savedIsUsed = m_isUsed = isUsed;
            // The int is cast without a range check, so unknown numbers reach AwardType as unnamed
            // enum values.
            m_type = (StandardSizeRecommendationAwardTypes)type;

        }


        public event PropertyChangedEventHandler PropertyChanged;
        protected void NotifyPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }



        public event PropertyChangingEventHandler PropertyChanging;
        protected void NotifyPropertyChanging(string propertyName)
        {
            if (this.PropertyChanging != null)
            {
                this.PropertyChanging(this, new PropertyChangingEventArgs(propertyName));
            }
        }



        public void RevertChanges()
        {
            // Each setter sees its own saved value, so it clears its flag and raises events only
            // if the current value differs. The final line then clears all flags and announces
            // UnsavedChanges once more.
            this.FilePath = m_savedFilePath;
            this.Name = m_savedName;
            this.IsUsed = m_savedIsUsed;

            this.UnsavedChanges = m_changedName = m_changedFilePath = m_changedIsUsed = false;
        }



        public void SaveChanges()
        {
            // Copying the current values makes them the baseline that later setter calls and
            // RevertChanges compare against.
            m_savedFilePath = m_filepath;
            m_savedName = m_name;
            m_savedIsUsed = m_isUsed;

            this.UnsavedChanges = m_changedName = m_changedFilePath = m_changedIsUsed = false;
        }

    }
}
