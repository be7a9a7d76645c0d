using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class StringHelper
    {
        /// <summary>The text with each + (a space as a URL's query encodes it) made a space again.</summary>
        public static string ReplacePlusWithSpace(string text)
        {
            return text == null ? null : text.Replace('+', ' ');
        }

    }
}
