using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A node of the stained-glass entries.</summary>
    public class SGDataNode
    {

        public System.Drawing.Bitmap Picture { get; set; }

        public string Name { get; set; }

        public SGDataNode()
        {
        }

        public SGDataNode(string name, string value)
        {
            Name = name;
            Value = value;
        }


        public string Value { get; set; }

        public List<string> Entries { get; } = new List<string>();

        /// <summary>True when the node has stained-glass data, not only child entries.</summary>
        public bool DataExist
        {
            get { return !string.IsNullOrEmpty(Value); }
        }

        /// <summary>The child entries, one a line.</summary>
        public string GetEntriesSerialization()
        {
            return string.Join("\n", Entries);
        }

        public void LoadEntriesSerialization(string text)
        {
            Entries.Clear();
            Entries.AddRange(text.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries));
        }

        /// <summary>The node's stained-glass data, as text.</summary>
        public string GetSGSerialization()
        {
            return Value ?? string.Empty;
        }

        public void LoadSGSerialization(string text)
        {
            Value = text;
        }
    }
}
