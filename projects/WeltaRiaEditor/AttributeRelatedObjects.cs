/*
 * Two plain data holders with auto-properties only: one for a model's ID, name, definition and
 * model type, and one for an attributes group's ID, name, table type, format, pricing type and
 * lookup flag.
 */
using System;
using TormeVex;


namespace WeltaRiaEditor
{
    public class EDMLCoreModelDetails
    {
        public int ID { get; set; }
        public String Name { get; set; }
        public String Definition { get; set; }
        public EdmlModelTypes ModelType { get; set; }
    }


    public class AttributesGroup
    {

        public int GroupId { get; set; }
        public String Name { get; set; }

        public String TableType { get; set; }
        public AttributesTableFormat AttributeFormat { get; set; }

        public PricingType GroupType { get; set; }
        public Boolean HasLookup { get; set; }

    }
}
