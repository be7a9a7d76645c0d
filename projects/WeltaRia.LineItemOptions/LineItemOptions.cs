/*
 * Rebuilds the bill-of-materials rows for a batch of line items. Existing BOM data for all the
 * lines is deleted first; then each line's BOM XML, taken from the item or fetched by its ID, is
 * walked and turned into rows in a DataSet of BOM tables that is written back once per line. The
 * walk starts at the CommonBOMS and Windows sections and recurses through nested multilevelbom
 * nodes. Each node becomes an assembly row with its instruction, routing and part rows, and each
 * part gets its own instruction rows. New assemblies and parts take negative temporary IDs from
 * two static counters that the entry method resets to -1, and child rows point at their parent
 * through those IDs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using TormeVex.Brands;
using ZALDETIA.RemoteDataAccessSQL;

namespace WeltaRia.LineItemOptions
{
    public static partial class LineItemOptions
    {
        /// <summary>
        /// Next temporary assembly ID to hand out. It starts at -1 and drops by one for each
        /// assembly row, so IDs stay negative and distinct across all line items within one call.
        /// </summary>
        static long m_iNextAssemblyID;
        /// <summary>
        /// Next temporary part ID, kept apart from the assembly counter and reset and advanced in
        /// the same way.
        /// </summary>
        static long m_iNextPartID;

        /// <summary>
        /// Each line item gets a fresh set of BOM tables that is filled and then saved. Only items
        /// whose XML is non-empty and has a document element get an entry in BOMs, and a repeated
        /// LineItemID keeps its first entry.
        /// </summary>
        public static void AddBomLineItemOptionsToAdditionalTables(List<LineItemToExtract> lineItems, LineItemOptionsDataAccess LineItemOptionsConnectionInfo, LineItemOptionsConfig config, out Dictionary<Guid, BomExtract> BOMs)
        {
            
                // Unless config.AllowMultipleCommonBOMForLineItems is set, CommonBOMS is processed
                // only for the first line item that actually has that node. A line without it does
                // not use up the turn, because the flag is set only after the node is found.
                bool bAddedCommonBOM = false;
                BOMs = new Dictionary<Guid, BomExtract>();
                string BOMXML;

                List<Guid> lineItemIDs = new List<Guid>();
                foreach (LineItemToExtract lineItem in lineItems)
                    lineItemIDs.Add(lineItem.LineItemID);

                // Runs once for all lines before any rows are added, so each later update inserts
                // into an already emptied set.
                LineItemOptionsDataAccess.DeleteBOMDataForLines(LineItemOptionsConnectionInfo.ParadigmMasterConnection, config.CommandTimeOut, lineItemIDs);

                // Reset once per call, not per line item, so temporary IDs never repeat inside one
                // call. For example, if the first line uses -1 to -3, the second line starts at
                // -4.
                m_iNextAssemblyID = -1;
                m_iNextPartID = -1;

                foreach (LineItemToExtract lineItem in lineItems)
                {

                    Guid LineItemID = lineItem.LineItemID;

                    // XML carried on the item wins; otherwise it is fetched by line item ID.
                    if (String.IsNullOrEmpty(lineItem.BOMXML))
                        BOMXML = RemoteDataAccessSQLStatic.GetBomXML(LineItemOptionsConnectionInfo.BraberenOrFENMEROConnection, config.CommandTimeOut, LineItemID);
                    else
                        BOMXML = lineItem.BOMXML;

                    if (BOMXML.Length > 0)
                    {
                        XmlDocument unitConfigBomXML = new XmlDocument();
                        // LoadXml throws on malformed XML, which stops the rest of the batch.
                        unitConfigBomXML.LoadXml(BOMXML);

                        if (unitConfigBomXML.DocumentElement != null)
                        {
                            // A new table set is fetched for each line item, so each
                            // UpdateBOMTables call writes only that line's rows.
                            DataSet bomTables = LineItemOptionsDataAccess.GetBOMTables(LineItemOptionsConnectionInfo.ParadigmMasterConnection, config.CommandTimeOut);

                            BomExtract currBom = new BomExtract();

                            // Example: with the flag false and three lines that each carry
                            // CommonBOMS, only the first line's common assemblies are added.
                            if (config.AllowMultipleCommonBOMForLineItems || !bAddedCommonBOM)
                            {
                                XmlNode commonBOMsNode = unitConfigBomXML.DocumentElement.SelectSingleNode("CommonBOMS");
                                if (commonBOMsNode != null)
                                {
                                    ProcessCommonBOMForAdditionalTables(commonBOMsNode, LineItemID, config, ref bomTables);
                                    bAddedCommonBOM = true;
                                }
                            }

                            XmlNode windowsNode = unitConfigBomXML.DocumentElement.SelectSingleNode("Windows");
                            if (windowsNode != null)
                            {
                                ProcessWindowsBOMForAdditionalTables(windowsNode, LineItemID, config, ref bomTables);
                            }

                            // Rows are written before the assembly IDs are read back, so the list
                            // below holds whatever the AssemblyID column contains after the
                            // update.
                            LineItemOptionsDataAccess.UpdateBOMTables(LineItemOptionsConnectionInfo.ParadigmMasterConnection, config.CommandTimeOut, bomTables);

                            //Getting Ids of the newly added Assemblies.
                            List<long> assemblyIds = new List<long>();
                            DataTable assemblies = bomTables.Tables["BomAssemblies"];
                            DataColumn assemIDCol = assemblies.Columns["AssemblyID"];
                            foreach (DataRow arrow in assemblies.Rows)
                            {
                                assemblyIds.Add((long)arrow[assemIDCol]);
                            }
                            currBom.AssemblyIDs = assemblyIds;

                            if (!BOMs.ContainsKey(LineItemID))
                            {
                                BOMs.Add(LineItemID, currBom);
                            }
                        }
                    }
                }
        }

        /// <summary>
        /// Each child of CommonBOMS is expected to wrap a multilevelbom node; a child without one
        /// is passed as null and adds nothing. Parent ID 0 marks a root, and isCommonBOM true makes
        /// instructions go straight onto the assembly.
        /// </summary>
        private static void ProcessCommonBOMForAdditionalTables(XmlNode commonBOMsNode, Guid lineItemID, LineItemOptionsConfig config, 
            ref DataSet bomTables)
        {
            foreach (XmlNode childNode in commonBOMsNode.ChildNodes)
            {
                ProcessMultiLevBOMNodeForAdditionalTables(childNode.SelectSingleNode("multilevelbom"), lineItemID,
                    0, config, null, true, ref bomTables);
            }
        }

        /// <summary>
        /// Only each window's BOMS node is read, so a window without one adds nothing. These roots
        /// are processed with isCommonBOM false, so their instructions are gathered before the
        /// assembly row is built.
        /// </summary>
        private static void ProcessWindowsBOMForAdditionalTables(XmlNode windowsNode, Guid lineItemID,
            LineItemOptionsConfig config, ref DataSet bomTables)
        {
            foreach (XmlNode windowNode in windowsNode.ChildNodes)
            {    
                //BOMS
                XmlNode bomsNode = windowNode.SelectSingleNode("BOMS");
                if (bomsNode != null)
                {
                    foreach (XmlNode childNode in bomsNode.ChildNodes)
                    {
                        ProcessMultiLevBOMNodeForAdditionalTables(childNode.SelectSingleNode("multilevelbom"), lineItemID,
                            0, config, null, false, ref bomTables);
                    }
                }
            }

        }

        /// <summary>
        /// Depth-first. The node's own assembly row is added first so that its ID can serve as the
        /// parent for each child under multilevelboms, and a null node adds nothing. bomData is
        /// passed down unchanged; because ProcessAssembly replaces a null list only in its own
        /// parameter, children receive the same value the caller passed.
        /// </summary>
        private static void ProcessMultiLevBOMNodeForAdditionalTables(XmlNode parentMultLevBom, Guid lineItemID, long parentAssemblyID,
            LineItemOptionsConfig config, BomInstructionDataList bomData, bool isCommonBOM,
            ref DataSet bomTables)
        {
            long iAssemblyID = 0;

            if (parentMultLevBom != null)
            {
                iAssemblyID = ProcessAssembly(parentMultLevBom, lineItemID, parentAssemblyID, config, bomData, isCommonBOM,
                    ref bomTables);

                XmlNode childBomsNode = parentMultLevBom.SelectSingleNode("multilevelboms");
                if (childBomsNode != null)
                {
                    foreach (XmlNode childNode in childBomsNode.ChildNodes)
                    {
                        ProcessMultiLevBOMNodeForAdditionalTables(childNode, lineItemID, iAssemblyID, 
                            config, bomData, isCommonBOM, ref bomTables);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the new temporary assembly ID. Instruction rows need that ID, so the order
        /// depends on the level. At a root window level, instructions are collected first, the row
        /// is built from the collected data, and the instructions are written afterwards. Otherwise
        /// the row is built first and each instruction is written straight away.
        /// </summary>
        private static long ProcessAssembly(XmlNode parentMultLevBom, Guid lineItemID, long parentAssemblyID,LineItemOptionsConfig config, BomInstructionDataList bomData, bool isCommonBOM,
            ref DataSet bomTables)
        {
            bool rootLevel = false;
            long iAssemblyID = 0;

            // bomData is not passed by ref, so the list created here is not seen by the caller.
            if (bomData == null || bomData.Count == 0)  //working off the current level's instructions not those of a higher one
            {
                bomData = new BomInstructionDataList();
                // A common BOM never counts as root level, so its instructions are never collected
                // into bomData.
                rootLevel = !isCommonBOM;
            }

            XmlNode instructionsNode = parentMultLevBom.SelectSingleNode("instructions");
            if (instructionsNode != null)
            {
                string instructionName, instructionValue;

                if (rootLevel)  //need to get data about the assembly before we can add the assembly record to the DB
                {
                    foreach (XmlNode instruction in instructionsNode.ChildNodes)
                    {
                        instructionName = instruction.SelectSingleNode("name").InnerText;
                        instructionValue = instruction.SelectSingleNode("value").InnerText;
                        // An instruction is kept only when its name is non-empty and its value is
                        // either non-empty or allowed empty by
                        // config.IncludeEmptyBOMInstructionValues. Assembly and part instructions
                        // use the same test.
                        if (!String.IsNullOrEmpty(instructionName) && (!String.IsNullOrEmpty(instructionValue) || config.IncludeEmptyBOMInstructionValues))
                        {
                            AddToBomData(instructionName, instructionValue, config, instruction, ref bomData);
                        }
                    }
                }

                //add the assembly record to the DB
                iAssemblyID = AddAssemblyRecord(parentMultLevBom, lineItemID, parentAssemblyID, bomData, ref bomTables);

                if (!rootLevel)  //wait to do the insert until we have the assembly ID
                {
                    foreach (XmlNode instruction in instructionsNode.ChildNodes)
                    {
                        instructionName = instruction.SelectSingleNode("name").InnerText;
                        instructionValue = instruction.SelectSingleNode("value").InnerText;
                        if (!String.IsNullOrEmpty(instructionName) && (!String.IsNullOrEmpty(instructionValue) || config.IncludeEmptyBOMInstructionValues))
                        {
                            AddAssemblyInstruction(iAssemblyID, instructionName, instructionValue, instruction, ref bomTables);
                        }
                    }
                }
            }
            else
            {
                // Without an instructions node the row is still added, and the root-level step
                // below then has nothing to write from the fresh, empty list.
                iAssemblyID = AddAssemblyRecord(parentMultLevBom, lineItemID, parentAssemblyID, bomData, ref bomTables);
            }

            if (rootLevel)
            {
                // The collected instructions are written now that the assembly ID exists.
                AddAssemblyInstructionsFromBOMData(bomData, iAssemblyID, ref bomTables);
            }

            // Each child of routing becomes one BOMRoutings row tied to this assembly.
            if (config.IncludeBOMRoutingData)
            {
                //The name of the routing can be found in the <routing> sub node
                XmlNode routingNode = parentMultLevBom.SelectSingleNode("routing");
                if (routingNode != null)
                {
                    foreach (XmlNode workCenterNode in routingNode.ChildNodes)
                    {
                        AddRoutingRecord(iAssemblyID, workCenterNode, ref bomTables);
                    }
                }
            }
            // Parts are added last, under this assembly's ID; a missing parts node adds none.
            ProcessPartsBom(parentMultLevBom.SelectSingleNode("parts"), iAssemblyID, config, ref bomTables);

            return iAssemblyID;
        }

        /// <summary>
        /// Each part row is added before its instructions so that they can reference the part's
        /// temporary ID.
        /// </summary>
        private static void ProcessPartsBom(XmlNode partsNode, long parentAssemblyID, 
            LineItemOptionsConfig config, ref DataSet bomTables)
        {
            if (partsNode != null)
            {
                string instructionName, instructionValue;
                foreach (XmlNode partNode in partsNode.ChildNodes)
                {
                    //create the part
                    long partID = AddPartRecord(partNode, parentAssemblyID, ref bomTables);

                    //create any instructions for the part
                    XmlNode instructionsNode = partNode.SelectSingleNode("instructions");
                    if (instructionsNode != null)
                    {
                        foreach (XmlNode instruction in instructionsNode.ChildNodes)
                        {
                            instructionName = instruction.SelectSingleNode("name").InnerText;
                            instructionValue = instruction.SelectSingleNode("value").InnerText;
                            if (!String.IsNullOrEmpty(instructionName) && (!String.IsNullOrEmpty(instructionValue) || config.IncludeEmptyBOMInstructionValues))
                            {
                                AddPartInstruction(partID, instructionName, instructionValue, instruction, ref bomTables);
                            }
                        }
                    }
                }
            }
        }

        private static void AddAssemblyInstructionsFromBOMData(BomInstructionDataList bomData, long assemblyID, ref DataSet bomTables)
        {
            foreach (BomInstructionData dataRow in bomData)
            {
                AddAssemblyInstruction(assemblyID, dataRow.Name, dataRow.Value, dataRow.Instruction, ref bomTables);
            }
        }

        /// <summary>
        /// Builds one BOMAssemblies row with the current temporary ID, and moves the counter on
        /// only after the row has been added.
        /// </summary>
        private static long AddAssemblyRecord(XmlNode assemblyBomNode, Guid lineItemID, long parentAssemblyID, BomInstructionDataList bomData, 
            ref DataSet bomTables)
        {
            DataRow assemblyRow;
            string valueData = "";
            double dblValue = 0;
            int iType = 0;
            bool bBool = false;
            long assemblyID = m_iNextAssemblyID;

            assemblyRow = bomTables.Tables["BOMAssemblies"].NewRow();
            assemblyRow["AssemblyID"] = assemblyID;
            assemblyRow["lineItemID"] = lineItemID;

            // Only child assemblies pass a negative parent ID; roots pass 0, and the column is
            // left unset.
            if (parentAssemblyID < 0)  //root level components have ParentAssemblyID of 0, so we leave it null to be 0 by default
            {
                assemblyRow["ParentAssemblyID"] = parentAssemblyID;
            }

            assemblyRow["Name"] = GetNodeData(assemblyBomNode, "name", 100);

            valueData = GetNodeData(assemblyBomNode, "bomassemblytype", 0);
            // A failed parse leaves the value at 0. For example, a missing or non-numeric
            // bomassemblytype gives Type 0, and the same holds for AssmValue, which is parsed with
            // the current culture.
            Int32.TryParse(valueData, out iType);
            assemblyRow["Type"] = iType;    

            valueData = GetNodeData(assemblyBomNode, "value", 0);
            Double.TryParse(valueData, out dblValue);
            assemblyRow["AssmValue"] = dblValue;

            valueData = GetNodeData(assemblyBomNode, "specialorder", 0);
            // Boolean.TryParse accepts only true or false text, case-insensitively. So "1" or
            // "yes" yields false and the column keeps its default.
            Boolean.TryParse(valueData, out bBool);
            if (bBool)                             //Default in DB is False so don't bother if it's false
                assemblyRow["SpecialOrder"] = bBool;

            valueData = GetNodeData(assemblyBomNode, "rush", 0);
            Boolean.TryParse(valueData, out bBool);
            if (bBool)                             //Default in DB is False so don't bother if it's false
                assemblyRow["Rush"] = bBool;

            valueData = GetNodeData(assemblyBomNode, "description", 100);
            if (!String.IsNullOrEmpty(valueData))
                assemblyRow["Description"] = valueData;

            // These three values come from bomData, which at root window levels holds what
            // AddToBomData collected from the instructions.
            assemblyRow["WindowSetNumber"] = bomData.WindowSetNumber;
            assemblyRow["WindowNumber"] = bomData.WindowNumber;
            assemblyRow["GlassNumber"] = bomData.GlassNumber;

            bomTables.Tables["BOMAssemblies"].Rows.Add(assemblyRow);

            // Moves from -1 to -2 and so on, so the next assembly in this call gets the next lower
            // value.
            m_iNextAssemblyID += -1; 

            return assemblyID;
        }

        /// <summary>
        /// The name is cut to 100 characters and the value to 2500 before storing, so a
        /// 3000-character value keeps its first 2500. Type is read from the instruction's own type
        /// child.
        /// </summary>
        private static void AddAssemblyInstruction(long parentAssemblyID, string name, string value, XmlNode instruction, ref DataSet bomTables)
        {
            DataRow instructionRow;
            int iType = 0;

            instructionRow = bomTables.Tables["BOMAssemblyInstructions"].NewRow();

            instructionRow["AssemblyID"] = parentAssemblyID;

            if (name.Length > 100)
                name = name.Remove(100);
            instructionRow["Name"] = name;

            if (value.Length > 2500)
                value = value.Remove(2500);    
            instructionRow["InstructionValue"] = value;

            Int32.TryParse(GetNodeData(instruction, "type", 0), out iType);
            if (iType > 0)
                instructionRow["Type"] = iType; //Default in DB is 0 so don't bother if it's zero

            bomTables.Tables["BOMAssemblyInstructions"].Rows.Add(instructionRow);
        }

        /// <summary>
        /// Creates one routing row per work-center node. The name is cut to 100 characters, and the
        /// description is cut to 200 and written only if present.
        /// </summary>
        private static void AddRoutingRecord(long parentAssemblyID, XmlNode routingNode, ref DataSet bomTables)
        {
            DataRow routingRow;

            routingRow = bomTables.Tables["BOMRoutings"].NewRow();

            routingRow["ParentAssmID"] = parentAssemblyID;

            string nodeData;

            nodeData = GetNodeData(routingNode, "name", 100);
            routingRow["Name"] = nodeData;

            nodeData = GetNodeData(routingNode, "description", 200);
            if (!string.IsNullOrEmpty(nodeData))
                routingRow["Description"] = nodeData;

            int iNodeData = 0;
            nodeData = GetNodeData(routingNode, "id", 0);
            // iNodeData is reused for Sequence below. TryParse resets it to 0 on failure, so a bad
            // Sequence never carries the work center ID over.
            Int32.TryParse(nodeData, out iNodeData);
            if (iNodeData > 0)
                routingRow["WorkCenterID"] = iNodeData;

            nodeData = GetNodeData(routingNode, "Sequence", 0);
            Int32.TryParse(nodeData, out iNodeData);
            if (iNodeData > 0)
                routingRow["Sequence"] = iNodeData;

            double dblCapacityUsed = 0;
            nodeData = GetNodeData(routingNode, "capacityused", 0);
            Double.TryParse(nodeData, out dblCapacityUsed);
            // CapacityUsed is written only when it parsed to a positive number.
            if (dblCapacityUsed > 0)
                routingRow["CapacityUsed"] = dblCapacityUsed;

            bomTables.Tables["BOMRoutings"].Rows.Add(routingRow);
        }

        /// <summary>
        /// Parts use their own counter, so a part and an assembly can hold the same temporary
        /// value, such as -1, in different tables.
        /// </summary>
        private static long AddPartRecord(XmlNode partNode, long parentAssemblyID, ref DataSet bomTables)
        {
            DataRow partRow;
            string valueData = "";
            double dblValue = 0;
            bool bBool = false;
            long partID = m_iNextPartID;

            partRow = bomTables.Tables["BOMParts"].NewRow();
            partRow["PartID"] = partID;
            partRow["ParentAssmID"] = parentAssemblyID;

            partRow["Code"] = GetNodeData(partNode, "id", 100);        // The Id is what is actually used to identify the part

            valueData = GetNodeData(partNode, "value", 0);
            Double.TryParse(valueData, out dblValue);
            partRow["PartValue"] = dblValue;

            valueData = GetNodeData(partNode, "specialorder", 0);
            Boolean.TryParse(valueData, out bBool);
            if (bBool)                             //Default in DB is False so don't bother if it's false
                partRow["SpecialOrder"] = bBool;

            valueData = GetNodeData(partNode, "description", 200);
            if (!String.IsNullOrEmpty(valueData))
                partRow["Description"] = valueData;

            bomTables.Tables["BOMParts"].Rows.Add(partRow);

            m_iNextPartID--;

            return partID;
        }

        /// <summary>
        /// Mirrors AddAssemblyInstruction but links the row to a part, with the same 100 and 2500
        /// character limits and the same rule of writing Type only when it is positive.
        /// </summary>
        private static void AddPartInstruction(long partID, string name, string value, XmlNode instruction, ref DataSet bomTables)
        {
            DataRow instructionRow;
            int iType = 0;

            instructionRow = bomTables.Tables["BOMPartInstructions"].NewRow();

            instructionRow["PartID"] = partID;

            if (name.Length > 100)
                name = name.Remove(100);      
            instructionRow["Name"] = name;

            if (value.Length > 2500)
                value = value.Remove(2500);
            instructionRow["InstructionValue"] = value;


            Int32.TryParse(GetNodeData(instruction, "type", 0), out iType);
            if (iType > 0)
                instructionRow["Type"] = iType; //Default in DB is 0 so don't bother if it's zero

            bomTables.Tables["BOMPartInstructions"].Rows.Add(instructionRow);
        }

        /// <summary>
        /// Returns the inner text of the first child matching childNodeName, or an empty string
        /// when the parent or the child is missing. A maxSize of 0 turns truncation off; otherwise
        /// the text is cut to its first maxSize characters, so "ABCDEFG" with 3 gives "ABC".
        /// </summary>
        private static string GetNodeData(XmlNode parentNode, string childNodeName, int maxSize)
        {
            string nodeData = "";

            if (parentNode != null)
            {
                // The name is evaluated as a case-sensitive XPath, so "Sequence" does not match a
                // "sequence" element.
                XmlNode childNode = parentNode.SelectSingleNode(childNodeName);
                if (childNode != null)
                {
                    nodeData = childNode.InnerText;
                    if (!String.IsNullOrEmpty(nodeData))
                    {
                        if (maxSize > 0 && nodeData.Length > maxSize)
                            nodeData = nodeData.Remove(maxSize);
                    }
                }
            }

            return nodeData;
        }
     }
}
