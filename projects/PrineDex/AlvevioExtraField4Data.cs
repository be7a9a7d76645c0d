/*
 * Parses a "value|flag" string into Value and a bool flag, and ToString writes it back in the same
 * shape.
 */
using System;
using TormeVex;

namespace PrineDex
{
    public class AlvevioExtraField4Data
    {
        public string Value { get; set; }

        public bool PropagateValueToChildQuotes { get; set; }

        /// <summary>
        /// Null or empty input leaves Value null and the flag false. Only the first two '|' pieces
        /// are read, and a second piece that isn't a bool leaves the flag false. Example:
        /// "abc|True" gives "abc" and true.
        /// </summary>
        public AlvevioExtraField4Data(string input)
        {
            if (!string.IsNullOrEmpty(input))
            {
                string[] arr = input.Split('|');
                if (arr.Length > 0)
                {
                    this.Value = arr[0];
                    if (arr.Length > 1)
                    {
                        bool res = false;
                        if (bool.TryParse(arr[1], out res))
                            this.PropagateValueToChildQuotes = res;
                    }
                }
            }
        }

        /// <summary>
        /// The flag is appended only when true, so "abc|False" comes back as "abc".
        /// </summary>
        public override string ToString()
        {
            return this.Value + (this.PropagateValueToChildQuotes ? "|" + this.PropagateValueToChildQuotes.ToString() : "");
        }
    }
}
