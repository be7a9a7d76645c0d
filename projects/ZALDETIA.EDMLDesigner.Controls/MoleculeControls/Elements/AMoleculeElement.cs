/*
 * Forms a base for molecule elements: each instance gets its own random Guid identity and raises
 * IDChanged when it is reassigned. Subclasses override Type and GetParentBondedAtom, and can raise
 * PropertyChanged through OnPropertyChanged.
 */
using System;


namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public abstract class AMoleculeElement : IMoleculeElement, System.ComponentModel.INotifyPropertyChanged
    {
        public event System.EventHandler IDChanged;


        /// <summary>
        /// A new Guid per instance gives each element a distinct ID unless one is assigned.
        /// </summary>
        private Guid oID = Guid.NewGuid();
        public AMoleculeElement()
        {
        }


        #region Properties


        #region ID
        public Guid ID
        {
            get
            {
                return oID;
            }
            set
            {
                // Assigning the same Guid raises no IDChanged.
                if (oID != value)
                {
                    oID = value;
                    OnIDChanged();
                }
            }
        }
        #endregion


        #region Type
        public virtual MoleculeTypes Type
        {
            get
            {
                return MoleculeTypes.NotSpecified;
            }
        }
        #endregion


        #endregion


        #region Methods


        #region GetParentBondedAtom
        public virtual AtomMoleculeElement GetParentBondedAtom()
        {
            // The base element has no bonded parent atom; callers must handle null.
            return null;
        }
        #endregion


        #region OnIDChanged
        protected virtual void OnIDChanged()
        {
            if (IDChanged != null) IDChanged(this, new System.EventArgs());
        }
        #endregion


        #endregion


        #region INotifyPropertyChanged Members
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Public, so code outside the element can raise PropertyChanged for any property name.
        /// </summary>
        public void OnPropertyChanged(string PropertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(PropertyName));
        }
        #endregion
    }
}
