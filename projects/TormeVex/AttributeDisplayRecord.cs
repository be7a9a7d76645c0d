/*
 * One attribute of a row: the label shown, such as "Extra Field 2", and its answer text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayRecord
    {
        public string DisplayName { get; set; }

        public string AnswerName { get; set; }


    }
}
