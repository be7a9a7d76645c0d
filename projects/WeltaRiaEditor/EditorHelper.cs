/*
 * Static helpers for editor text: a file-name test for image extensions, a formatter that turns
 * grouped messages into an indented text block, and a cropper that cuts long message text down to
 * its first 20 lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace WeltaRiaEditor
{
    public static class EditorHelper
    {
        /// <summary>
        /// Only the five lowercase extensions match, and the test is case-sensitive, so "photo.JPG"
        /// returns false; a null name throws.
        /// </summary>
        public static bool IsImageFile(string sFile)
        {
            return ((sFile.EndsWith(".jpg")) ||
                    (sFile.EndsWith(".jpeg")) ||
                    (sFile.EndsWith(".bmp")) ||
                    (sFile.EndsWith(".gif")) ||
                    (sFile.EndsWith(".png")));
        }

        public static string BuildMessageBodyFromDictionary(Dictionary<string, List<string>> Messages)
        {
            StringBuilder sb = new StringBuilder();
            string tabString = "     ";
            
            foreach (var attributeMessage in Messages)
            {    
                // A key whose list is empty is left out, so no heading is written without messages
                // under it.
                if (attributeMessage.Value.Count > 0)
                {
                    sb.AppendLine(attributeMessage.Key + ":");
                    foreach (string message in attributeMessage.Value)
                    {
                        sb.AppendLine(tabString + message);
                    }
                }
            }

            return sb.ToString();
        }

        public static string CropMessage(System.Text.StringBuilder sb)
        {
            // crop off the message if it is too long
            string szMessages = sb.ToString();
            // Text of 700 characters or fewer is returned unchanged, however many lines it has.
            if (szMessages.Length > 700)
            {
                // keep at most the first 20 lines of the message
                int iIndex = 0;
                int iCarriageReturnLength = Environment.NewLine.Length;
                int iCountCrLfPair = 0;

                do
                {
                    iIndex = szMessages.IndexOf(Environment.NewLine, iIndex);

                    if (iIndex >= 0)
                    {
                        iIndex += iCarriageReturnLength; // to continue looking for the carriage return linefeed pair from the next character after this match
                    }

                    // Each pass counts one line break; the loop ends after the 20th, when IndexOf
                    // finds no further break (-1), or when the break found ends the text.
                    iCountCrLfPair++;
                }
                while ((iCountCrLfPair < 20) && ((iIndex >= 0) && (iIndex < szMessages.Length)));

                // remove everything after the last kept line
                if ((iIndex >= 0) && (iIndex < szMessages.Length))
                {
                    // For example, 30 lines totalling 800 characters are cut just after the 20th
                    // break; with fewer than 20 breaks, or the 20th at the very end, nothing is
                    // removed.
                    szMessages = szMessages.Remove(iIndex);
                }
            }
            return szMessages;
        }
    }
}
