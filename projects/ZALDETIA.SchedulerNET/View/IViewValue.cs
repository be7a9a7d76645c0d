using System.Xml;

namespace ZALDETIA.View
{
    /// <summary>
    /// Wrapper class for memebers of the ViewValueCollection class
    /// </summary>
    public interface IViewValue
    {
        /// <summary>
        /// Cell text exactly as it is shown and exported.
        /// </summary>
        string Value { get; set; }
        /// <summary>
        /// Does this DataValue differ since the last save?
        /// </summary>
        bool ValueDiffers { get; set; }

        /// <summary>
        /// clone method
        /// </summary>
        /// <returns></returns>
        IViewValue CloneMe();

        /// <summary>
        /// Writes and reads this value as XML; both sides must use the same format.
        /// </summary>
        string GetSerialization();
        string LoadSerialization(XmlNode Node);
    }
}
