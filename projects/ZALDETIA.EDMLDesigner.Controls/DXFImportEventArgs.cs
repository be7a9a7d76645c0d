/*
 * Carries the results of DXF imports. One event argument type pairs a single file name with the
 * components loaded from it. A second type holds an array of items for a finished batch, and each
 * item pairs a file name with its components. The constructors set the values, and protected
 * setters let subclasses replace them.
 */
using System;

using ZALDETIA.EDMLCore.Elements.Component;

namespace ZALDETIA.EDMLDesigner.Controls
{
    public class DXFImportedEventArgs : EventArgs
    {
        private string sFileName = string.Empty;
        private AComponent[] oLoadedComponents;
        
        public DXFImportedEventArgs(string NewFileName, AComponent[] NewLoadedComponents)
        {
            this.FileName = NewFileName;
            this.LoadedComponents = NewLoadedComponents;
        }

        /// <summary>
        /// The setter compares strings by value and assigns only when they differ, so passing null
        /// replaces the empty-string default.
        /// </summary>
        public string FileName { get { return this.sFileName; } protected set { if (this.sFileName != value) { this.sFileName = value; } } }
        /// <summary>
        /// Arrays compare by reference, so the caller's array itself is stored and later element
        /// changes show through here.
        /// </summary>
        public AComponent[] LoadedComponents { get { return this.oLoadedComponents; } protected set { if (this.oLoadedComponents != value) { this.oLoadedComponents = value; } } }
    }

    public class DXFImportCompleteEventArgs : EventArgs
    {
        private DXFImportItem[] oImportedModels;

        public DXFImportCompleteEventArgs(DXFImportItem[] NewImportedModels)
        {
            this.ImportedModels = NewImportedModels;
        }

        public DXFImportItem[] ImportedModels { get { return this.oImportedModels; } protected set { if (this.oImportedModels != value) { this.oImportedModels = value; } } }
    }

    /// <summary>
    /// Same pairing as DXFImportedEventArgs but not an EventArgs; it is the element type of
    /// ImportedModels.
    /// </summary>
    public class DXFImportItem
    {
        private string sFileName = string.Empty;
        private AComponent[] oLoadedComponents;

        public DXFImportItem(string NewFileName, AComponent[] NewLoadedComponents)
        {
            this.FileName = NewFileName;
            this.LoadedComponents = NewLoadedComponents;
        }

        public string FileName { get { return this.sFileName; } protected set { if (this.sFileName != value) { this.sFileName = value; } } }
        public AComponent[] LoadedComponents { get { return this.oLoadedComponents; } protected set { if (this.oLoadedComponents != value) { this.oLoadedComponents = value; } } }

    }
}
