using System.Collections.Generic;
using System.Xml.Linq;

namespace WeltaRia.BusinessLogic
{
    /// <summary>What a PK update found wrong in a converted favorite: InvalidQuestion, QuestionMissing, or another kind.</summary>
    public enum PKConversionErrorsType
    {
        Other,
        InvalidQuestion,
        QuestionMissing,
    }

    /// <summary>One message of a PK update.</summary>
    public class PKConversionException
    {
        public PKConversionErrorsType PKConversionError { get; set; }
        public string ErrorMessage { get; set; }
    }

    /// <summary>The messages of a PK update, read from its changes XML (one Change element a message).</summary>
    public class PKConversionErrorList : List<PKConversionException>
    {
        public void LoadSerialization(string serialization)
        {
            if (string.IsNullOrEmpty(serialization))
            {
                return;
            }

            foreach (XElement change in XElement.Parse(serialization).Elements("Change"))
            {
                Add(new PKConversionException { ErrorMessage = (string)change.Attribute("Message") });
            }
        }
    }
}
