/*
 * A list of report associations that returns its contents as the string produced by
 * ModelData.ToXml.
 */
using TormeVex;
using System.Collections.Generic;
using System;
namespace WeltaRia.WebCommon
{
    public class ReportAssociations : List<ReportAssociation>
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

    }
}
