/*
 * Declares what the special-order screen and its read-only form must offer, and loads the
 * special-order steps from an XML file. CustomProcessConfiguration reads every Step element into
 * one of two collections, chosen by the dynamicStatus flag. Steps keeps statuses as
 * SpecialOrderStatus values, and DynamicSteps keeps them as plain numbers. Each step keeps its
 * users as hash codes of their lowercased names. The loaded configuration is what the Initialize
 * overloads that take one receive.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.ApplicationConfiguration.CustomProcess
{
    /// <summary>The special-order (custom process) screen a line's review opens.</summary>
    public interface ICustomProcess
    {
        event EventHandler<WorkflowEventArgs> CancelEngineering;
        event EventHandler<WorkflowEventArgs> CompleteCustomTask;
        /// <summary>With the custom process workflow.</summary>
        void Initialize(clsApplicationObject appObject, clsQuotation quote, ref clsLineItemMaster line, clsLineItem lineItem, bool forbidSpecLineEditing, AProgrammingPoints programmingPoints, bool forceCopy);
        /// <summary>With the configured steps.</summary>
        void Initialize(clsApplicationObject appObject, clsLineItem lineItem, Guid lineItemMasterID, string lineNumber, string quoteNumber, Guid clientID, Guid quoteID, Guid userID,
            CustomProcessStep step, CustomProcessConfiguration configuration, bool forbidSpecLineEditing, ref clsLineItemMaster line, clsQuotation quote, CustomProcessStepDynamic stepDynamic, AProgrammingPoints programmingPoints);
        clsLineItemMaster LineItemMaster { get; }
        bool QuoteOrdered { get; }
        bool UpdateQuoteStatus { get; }
    }

    public interface ICustomProcessReadOnly
    {
        void Initialize(clsApplicationObject appObject, clsQuotation quote, ref clsLineItemMaster line, clsLineItem lineItem, AProgrammingPoints programmingPoints);
        void Initialize(clsQuotation quote, clsLineItem lineItem, ref clsLineItemMaster line, clsApplicationObject appObject, AProgrammingPoints programmingPoints, CustomProcessConfiguration configuration);
        clsLineItemMaster LineItemMaster { get; }
    }

    /// <summary>A step of the special-order process: the status it waits in and who may act on it.</summary>
    public class CustomProcessStep
    {
        public SpecialOrderStatus WaitingStatus { get; set; }
        public string WaitingName { get; set; }
        public bool UseEngineerGroupForSecurity { get; set; }
        /// <summary>The users who may act, by the hash of their lowercased user name.</summary>
        public List<int> Users { get; } = new List<int>();
    }

    public class CustomProcessStepDynamic
    {
        public int WaitingStatus { get; set; }
        public string WaitingName { get; set; }
        public bool UseEngineerGroupForSecurity { get; set; }
        public List<int> Users { get; } = new List<int>();
    }

    /// <summary>
    /// The special-order process's steps, read from CustomProcess.xml beside the program:
    /// &lt;CustomProcess&gt;&lt;Step ID="1" Status="..." Name="..." Engineer="true" Users="a;b" /&gt;...
    /// (Status is a SpecialOrderStatus name, or its number for dynamic statuses).
    /// </summary>
    public class CustomProcessConfiguration
    {
        /// <summary>
        /// Filled only when the file is read without dynamicStatus: keys are the Step IDs as int,
        /// values are CustomProcessStep objects.
        /// </summary>
        public Hashtable Steps { get; } = new Hashtable();
        /// <summary>
        /// Filled only when dynamicStatus is set, and Steps then stays empty; the reverse holds
        /// without the flag.
        /// </summary>
        public Dictionary<int, CustomProcessStepDynamic> DynamicSteps { get; } = new Dictionary<int, CustomProcessStepDynamic>();

        /// <summary>
        /// Reads CustomProcess.xml from the program's base directory, with statuses given as
        /// SpecialOrderStatus names.
        /// </summary>
        public CustomProcessConfiguration() : this(null, false)
        {
        }

        public CustomProcessConfiguration(string path, bool dynamicStatus)
        {
            // A null path falls back to CustomProcess.xml in the application's base directory.
            path = path ?? System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CustomProcess.xml");
            // A missing file is not an error: both step collections stay empty.
            if (!System.IO.File.Exists(path))
                return;
            var document = new System.Xml.XmlDocument();
            document.Load(path);
            // Step elements at any depth are read in document order; a later Step with the same ID
            // replaces the earlier one, since both collections are set by key.
            foreach (System.Xml.XmlElement element in document.SelectNodes("//Step"))
            {
                // A missing or non-numeric ID makes int.Parse throw FormatException, which ends
                // the constructor.
                int id = int.Parse(element.GetAttribute("ID"));
                // Only the exact text "true" turns the engineer group on; "True" or "1" leave it
                // off.
                bool engineer = element.GetAttribute("Engineer") == "true";
                var users = new List<int>();
                // Empty entries are dropped, so "a;;b;" gives two users.
                foreach (string user in element.GetAttribute("Users").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                    users.Add(user.ToLower().GetHashCode());
                if (dynamicStatus)
                {
                    // Here Status has to be a number; a status name makes int.Parse throw.
                    var step = new CustomProcessStepDynamic { WaitingStatus = int.Parse(element.GetAttribute("Status")), WaitingName = element.GetAttribute("Name"), UseEngineerGroupForSecurity = engineer };
                    step.Users.AddRange(users);
                    DynamicSteps[id] = step;
                }
                else
                {
                    // Here Status has to name a SpecialOrderStatus member, matched
                    // case-sensitively; Enum.Parse also takes a numeric string, and an unknown
                    // name throws ArgumentException.
                    var step = new CustomProcessStep { WaitingStatus = (SpecialOrderStatus)Enum.Parse(typeof(SpecialOrderStatus), element.GetAttribute("Status")), WaitingName = element.GetAttribute("Name"), UseEngineerGroupForSecurity = engineer };
                    step.Users.AddRange(users);
                    Steps[id] = step;
                }
            }
        }
    }
}
