/*
 * Models a list with its ID, its name, and its field and view definitions, built either empty from
 * an ID and name or by parsing an XML list element. Parsing reads the child Fields/Field and
 * Views/View elements into SP2007Field and SP2007View objects and stores them in dictionaries
 * keyed by field Key and by view Name.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace EvtaNia
{
    class SP2007List
    {
        Guid _gID;
        string _sName;
        Dictionary<string, SP2007Field> _oFields = new Dictionary<string, SP2007Field>();
        Dictionary<string, SP2007View> _oViews = new Dictionary<string, SP2007View>();


        public SP2007List(Guid ID, string Name)
        {
            _gID = ID;
            _sName = Name;
        }

        public SP2007List(XmlNode ListNode)
        {
            _sName = ListNode.Attributes["Name"].Value;
            // The ID attribute must be a GUID string; anything else makes the Guid constructor
            // throw a FormatException.
            _gID = new Guid(ListNode.Attributes["ID"].Value);

            SP2007Field oF;
            foreach (System.Xml.XmlNode FieldNode in ListNode.SelectNodes("Fields/Field"))
            {
                oF = new SP2007Field(FieldNode);
                this.AddField(oF);
            }

            SP2007View oV;
            foreach (System.Xml.XmlNode ViewNode in ListNode.SelectNodes("Views/View"))
            {
                oV = new SP2007View(ViewNode);
                this.AddView(oV);
            }
        }

        public void AddField(SP2007Field Field)
        {
            // Dictionary.Add throws ArgumentException on a duplicate key, so two fields with the
            // same Key, or two views with the same Name, stop the XML constructor.
            _oFields.Add(Field.Key, Field);
        }

        public void AddView(SP2007View View)
        {
            _oViews.Add(View.Name, View);
        }


        public Guid ID
        {
            get
            {
                return _gID;
            }
        }

        public string Name
        {
            get
            {
                return _sName;
            }
        }

        public Dictionary<string,SP2007Field> 
            Fields
        {
            get
            {
                return _oFields;
            }
        }

        public Dictionary<string, SP2007View> Views
        {
            get
            {
                return _oViews;
            }
        }


    }
}
