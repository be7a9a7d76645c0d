using System;
using System.ComponentModel;
using System.Xml;

namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// The base of every EDML element: its unique identifier, its kind, change notification, and the
    /// copy, clone, EDML and validation members each element overrides and calls on its base.
    /// </summary>
    public abstract class AEDMLElement : IEDMLElement, ICopyable, IDeepCopyable, IDeepClonable, ICloneable, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public Guid UniqueID { get; protected internal set; } = Guid.NewGuid();

        public virtual EDMLElementTypes EDMLElementType
        {
            get { return EDMLElementTypes.NotSpecified; }
        }

        protected virtual void OnPropertyChanged(string PropertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(PropertyName));
        }

        /// <summary>A new element of the same class with this one's values copied (Copy).</summary>
        public virtual object Clone()
        {
            AEDMLElement NewItem = (AEDMLElement)Activator.CreateInstance(GetType());
            NewItem.Copy(this);
            return NewItem;
        }

        /// <summary>A new element of the same class with this one's values deep-copied (DeepCopy).</summary>
        public virtual object DeepClone()
        {
            AEDMLElement NewItem = (AEDMLElement)Activator.CreateInstance(GetType());
            NewItem.DeepCopy(this);
            return NewItem;
        }

        public virtual void Copy(object SourceObject) { }

        public virtual void DeepCopy(object SourceObject) { }

        /// <summary>The base writes nothing of its own, so it reads nothing back.</summary>
        public virtual void LoadFromEDML(XmlElement SourceNode) { }

        /// <summary>The element's own node, named after its class; the element adds its values to it.</summary>
        public virtual XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            return ParentDocument.CreateElement(GetType().Name);
        }

        public virtual bool IsElementValid(ref string ValidationErrorMessage)
        {
            return true;
        }
    }
}
