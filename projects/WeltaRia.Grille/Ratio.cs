/*
 * Holds one ratio of a look as plain settable data, filled either property by property or all at
 * once by the full constructor.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A ratio of a look.</summary>
    public class Ratio
    {

        public Ratio()
        {
        }

        public Ratio(int id, string name, LookConfigurations configuration, Guid answerID, RatioTypes ratioType, List<float> values)
        {
            ID = id;
            Name = name;
            Configuration = configuration;
            AnswerID = answerID;
            RatioType = ratioType;
            // The caller's list itself is kept, so later changes to that list show through Values.
            Values = values;
        }

        public int ID { get; set; }

        public string Name { get; set; }

        public LookConfigurations Configuration { get; set; }

        public Guid AnswerID { get; set; }

        public RatioTypes RatioType { get; set; }

        public List<float> Values { get; set; }
    }
}
