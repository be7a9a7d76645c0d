/*
 * Holds a value and a flag read from text of the form "value|flag", and writes them back in that
 * same form.
 */
using System;

namespace TorraTo.LineItemContainerBottomModule
{
    public class AlvevioExtraField4Data
    {
        public string Value { get; set; }
        public bool PropagateValueToChildQuotes { get; set; }

        public AlvevioExtraField4Data(string input)
        {
            if (string.IsNullOrEmpty(input))
            {
                return;
            }
            // Parts after the second are ignored, and a flag part that does not parse as a boolean
            // leaves the property false.
            string[] parts = input.Split('|');
            if (parts.Length > 0)
            {
                Value = parts[0];
                if (parts.Length > 1)
                {
                    bool val = false;
                    if (Boolean.TryParse(parts[1], out val))
                    {
                        PropagateValueToChildQuotes = val;
                    }
                }
            }
        }

        public override string ToString()
        {
            // The flag is written only when true, so "A|False" rebuilds as "A", which parses back
            // to the same state.
            return Value + (PropagateValueToChildQuotes ? "|" + PropagateValueToChildQuotes.ToString() : "");
        }
    }
}
