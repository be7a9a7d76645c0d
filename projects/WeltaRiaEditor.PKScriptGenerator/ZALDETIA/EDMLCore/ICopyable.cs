namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// This interface is used to implement shallow copy method.
    /// </summary>
    public interface ICopyable
    {
        /// <summary>
        /// This method is used to shallow copy the information from one object
        /// to another.
        /// </summary>
        /// <param name="SourceObject">Object from which to copy value</param>
        void Copy(object SourceObject);
    }

    /// <summary>
    /// This interface is used to implement deep copy method.
    /// </summary>
    public interface IDeepCopyable
    {
        /// <summary>
        /// This method is used to deep copy the information from one object
        /// to another.
        /// </summary>
        /// <param name="SourceObject">Object from which to copy value</param>
        void DeepCopy(object SourceObject);
    }
    /// <summary>
    /// This interface is used to implement deep clone method.
    /// </summary>
    public interface IDeepClonable
    {
        /// <summary>
        /// This method is used to deep clone current object and returns the cloned object.
        /// </summary>
        object DeepClone();
    }
}
