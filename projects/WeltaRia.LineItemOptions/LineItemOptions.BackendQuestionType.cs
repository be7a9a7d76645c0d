/*
 * Turns unit configuration XML and BOM XML into rows of a line item options table, then saves them
 * through LineItemOptionsDataAccess. AddLineItemOptions deletes old rows once per batch and clones
 * the cached schema. It then calls ProcessLineItemOptions, which first maps windows, window sets
 * and mulls to line items from the groupings and then walks window sets, windows, subunits, glass,
 * grilles and mulls. AddBomLineItemOptions does the same for BOM XML through ProcessCommonBOM,
 * ProcessWindowsBOM and a recursive multilevel BOM walk. Every row goes through the longest
 * AddLineItemOption overload. Mull and unit relationship rows are written only after every window
 * has been read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Xml;
using TormeVex.Brands;
using WeltaRia.WebCommon;
using ZALDETIA.RemoteDataAccessSQL;

namespace WeltaRia.LineItemOptions
{
    public static partial class LineItemOptions
    {
        /// <summary>
        /// Selects which backend question-and-answer lookup AddQuestions uses. WindowsetLayout has
        /// no case there, so it gets no lookup.
        /// </summary>
        public enum BackendQuestionType
        {
            /// <summary>
            /// Makes AddQuestions use the LoadQnA_XQ lookup. Window question groups and glass
            /// questions use it, and it is also the starting value for grouping questions.
            /// </summary>
            Window,
            /// <summary>
            /// Makes AddQuestions use the LoadQnA_XG lookup. ProcessLineItemOptions picks it for
            /// question groups read from a window grouping.
            /// </summary>
            Wrapping,
            /// <summary>
            /// Makes AddQuestions use the LoadQnA_GL lookup. It is passed only for the questions
            /// under a window's grilleapp node.
            /// </summary>
            GrilleApp,
            WindowsetLayout
        }

        /// <summary>
        /// Question group used for every row that AddOtherWindowData writes, whether the unit is a
        /// top-level window or not.
        /// </summary>
        const string WINDOW_DATA = "Window Data";
        /// <summary>
        /// Question group for the template attribute rows that AddSubUnitInfo writes, in both the
        /// lookup branch and the raw value branch.
        /// </summary>
        const string TEMPLATES = "Templates";

        #region Bom

        /// <summary>
        /// Writes CommonBOMS into the line item option rows. Each child is expected to hold a
        /// multilevelbom.
        /// </summary>
        static void ProcessCommonBOM(XmlNode commonBOMsNode, Guid lineItemID, ref DataTable dtLIOptions, LineItemOptionsConfig Config, int quoteStatus)
        {
            // Each CommonBOMS child is a wrapper whose multilevelbom child is passed on. A child
            // without one yields null, and ProcessMultiLevBOMNode then does nothing for it.
            foreach (XmlNode childNode in commonBOMsNode.ChildNodes)
            {
                // Passing true keeps the group name "Common BOM" by default and stops root-level
                // gathering. Common BOM rows are therefore written straight away, with window set
                // 0, window 0, window set ID 0 and glass 0.
                ProcessMultiLevBOMNode(childNode.SelectSingleNode("multilevelbom"), lineItemID,
                  ref dtLIOptions, Config, null, true, quoteStatus);
            }
        }
        /// <summary>
        /// Walks a multilevelbom tree depth-first. The group name is the assembly name, or "Common
        /// BOM" when the name node is missing, or for common BOMs unless
        /// UseBOMNameForCommonBOMGroupName is set.
        /// </summary>
        static void ProcessMultiLevBOMNode(XmlNode parentMultLevBom, Guid lineItemID,
         ref DataTable dtLIOptions, LineItemOptionsConfig config, BomInstructionDataList bomData,
         bool isCommonBOM, int quoteStatus)
        {
            // A null node ends this branch quietly, so a wrapper with no multilevelbom adds no
            // rows and no children.
            if (parentMultLevBom != null)
            {
                string groupName;
                // For window BOMs the name node is always read. For common BOMs it is read only
                // with UseBOMNameForCommonBOMGroupName. Both fall back to "Common BOM" when the
                // node is missing.
                if (!isCommonBOM || config.UseBOMNameForCommonBOMGroupName)
                {
                    if (parentMultLevBom.SelectSingleNode("name") != null)
                    {
                        // InnerText is used untrimmed, so any surrounding whitespace stays in the
                        // group name and also reaches the "DLO" prefix test in
                        // GetGlassNumberFromName.
                        groupName = parentMultLevBom.SelectSingleNode("name").InnerText;
                    }
                    else
                        groupName = "Common BOM";
                }
                else
                    groupName = "Common BOM";

                // Passing null here gives every level its own bomData. As a result every
                // non-common level counts as root level, and its instructions become the BOM data
                // for that level.
                ProcessMultiLevBOMData(parentMultLevBom, groupName,
                           lineItemID, ref dtLIOptions, config, null, isCommonBOM, quoteStatus);

                // Children are visited only after this level's own rows are written, so in the
                // table a parent's rows always come before its children's rows.
                XmlNode childBomsNode = parentMultLevBom.SelectSingleNode("multilevelboms");
                if (childBomsNode != null)
                {
                    // Every element under multilevelboms is passed on as a multilevelbom itself.
                    // The top levels differ, because there a wrapper child is searched for its
                    // multilevelbom.
                    foreach (XmlNode childNode in childBomsNode.ChildNodes)
                        ProcessMultiLevBOMNode(childNode, lineItemID, 
                            ref dtLIOptions, config, bomData, isCommonBOM, quoteStatus);
                }
            }
        }
        /// <summary>
        /// Writes one assembly level's instructions, extra fields, routings and parts as option
        /// rows, using XmlType 2. At root level, instructions are gathered first so the window,
        /// window set and glass numbers are known before any row is written.
        /// </summary>
        static void ProcessMultiLevBOMData(XmlNode parentMultLevBom, string groupName,
         Guid lineItemID, ref DataTable dtLIOptions, LineItemOptionsConfig config,
         BomInstructionDataList bomData, bool isCommonBOM, int quoteStatus)
        {
            // rootLevel decides whether instructions are held back in bomData and written together
            // later, or written one by one as they are read.
            bool rootLevel = false;
            // A common BOM also gets a fresh, empty list here. Its rows therefore carry window set
            // number 0, window number 0 and window set ID 0.
            if (bomData == null || bomData.Count == 0)  //working off the current level's instructions not those of a higher one
            {
                bomData = new BomInstructionDataList();
                // Common BOMs are never root level. Their instructions skip AddToBomData, so names
                // like "Window Number" are written as ordinary rows instead of setting numbers.
                rootLevel = !isCommonBOM;
            }
            
            // Glass number 0 is the default. It stays 0 for common BOMs, and when neither config
            // flag supplies a number.
            int glassNumber = 0;
            if (!isCommonBOM && config.GetGlassNumberFromAssemblyName)
            {
                // The glass number is taken from a "DLO n" style assembly name only for window
                // BOMs, and only when GetGlassNumberFromAssemblyName is set.
                glassNumber = GetGlassNumberFromName(groupName);
            }

            // Instructions are read before extra fields, routings and parts. At root level those
            // later rows use the window and window set numbers that the instructions place on
            // bomData.
            XmlNode instructionsNode = parentMultLevBom.SelectSingleNode("instructions");
            if (instructionsNode != null)
            {
                string instructionName, instructionValue;
                foreach (XmlNode instruction in instructionsNode.ChildNodes)
                {
                    // Each instruction needs both a name and a value child. If either is missing,
                    // SelectSingleNode returns null and reading InnerText throws.
                    instructionName = instruction.SelectSingleNode("name").InnerText;
                    instructionValue = instruction.SelectSingleNode("value").InnerText;
                    // An instruction whose name text is empty is dropped, whatever its value.
                    if (!string.IsNullOrEmpty(instructionName))
                    {
                        // An empty value is kept only with IncludeEmptyBOMInstructionValues. For
                        // example, name "Color" with value "" gives no row by default and an
                        // empty-answer row with the flag set.
                        if (!string.IsNullOrEmpty(instructionValue) || config.IncludeEmptyBOMInstructionValues)
                        {
                            // At root level the rows are written later by AddBomToLIOptions, once
                            // the window and glass numbers have been set from the instructions.
                            if (rootLevel)  //we check for rootLevel here as things like glassnumber might exist further down in those cases we need the glass number
                            {
                                // AddToBomData may store this instruction as a window, window set,
                                // WSID or glass number instead of keeping it as an output row.
                                AddToBomData(instructionName, instructionValue, config, instruction, ref bomData);
                            }
                            else
                            {
                                // On the non-root path each row takes bomData's current numbers,
                                // which are 0 for a fresh list. XmlType 2 marks the row as BOM
                                // data, and bar number 0 leaves GrilleBarNumber unset.
                                AddLineItemOption(bomData.WindowSetNumber, bomData.WindowNumber, glassNumber, groupName, instructionName, instructionValue, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, bomData.WindowSetID, 2, 0, quoteStatus);
                            }
                        }
                    }
                }
            }

            // Root-level rows are flushed only after every instruction has been seen. A "Window
            // Number" instruction that comes last therefore still applies to every row of the
            // level.
            if (rootLevel)
            {
                // A glass number taken from an instruction replaces one parsed from the name only
                // when GetGlassNumberFromInstruction is set.
                if (config.GetGlassNumberFromInstruction)
                    glassNumber = bomData.GlassNumber;
                // AddBomToLIOptions picks bomData.GlassNumber or 0 from the same flag on its own,
                // so the local glassNumber is not passed to it.
                AddBomToLIOptions(bomData, groupName, lineItemID, ref dtLIOptions, quoteStatus, config);
            }

            // Extra assembly fields are written in this fixed order. Each becomes one row whose
            // question is the XML element name and whose answer is its text.
            if (config.IncludeBOMOtherAssemblyData)
            {
                // A null exclude value means the row is written whenever the element exists and
                // its text is not empty.
                AddExtraBOMData(parentMultLevBom, "value", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "bomassemblytype", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                // The last argument is a value that suppresses the row. Here a "False" flag is not
                // written. A null means every non-empty value is written.
                AddExtraBOMData(parentMultLevBom, "specialorder", bomData, glassNumber, groupName, lineItemID, dtLIOptions , "False", quoteStatus);
                // purchased and rush follow the same rule as specialorder: the row appears only
                // for values other than "False", compared without regard to case.
                AddExtraBOMData(parentMultLevBom, "purchased", bomData, glassNumber, groupName, lineItemID, dtLIOptions , "False", quoteStatus);
                AddExtraBOMData(parentMultLevBom, "rush", bomData, glassNumber, groupName, lineItemID, dtLIOptions , "False", quoteStatus);
                AddExtraBOMData(parentMultLevBom, "referenceid", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "group", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "partnumber", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "warehouselocation", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "description", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                
                // routecode and machine are read from the assembly node itself, separately from
                // the per-work-center routing fields handled below.
                AddExtraBOMData(parentMultLevBom, "routecode", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                AddExtraBOMData(parentMultLevBom, "machine", bomData, glassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);

            }

            // Routing rows use the assembly's glass number. At root level this may already have
            // been replaced from the instructions.
            if (config.IncludeBOMRoutingData)
            {
                XmlNode routingNode = parentMultLevBom.SelectSingleNode("routing");
                if (routingNode != null)
                {
                   
                    // Each child of routing is one work center. Its rows come out in the same
                    // field order every time, starting with a "Routing name" row.
                    foreach (XmlNode node in routingNode.ChildNodes)
                    {
                        string routingName;
                        XmlNode routingNameNode = node.SelectSingleNode("name");
                        if (routingNameNode !=null)
                        {
                            routingName = routingNameNode.InnerText;

                        }
                        else
                            routingName = "routing";

                        // A work center without a name node is exported under the name "routing".
                        AddLineItemOption(bomData.WindowSetNumber, bomData.WindowNumber, glassNumber, groupName, "Routing name", routingName, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, bomData.WindowSetID, 2, 0, quoteStatus);
                        // Routing fields are grouped as assembly name + delimiter + routing name,
                        // so two routings on one assembly stay apart.
                        routingName = groupName + config.BOMGroupNameDelimiter + routingName;
                        // These rows use the combined group name, while the "Routing name" row
                        // just written keeps the plain assembly group.
                        AddExtraBOMData(node, "id", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "description", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        // An exclude value of "0" drops zero amounts. For example, a work center
                        // with capacityused "0" gets no capacityused row.
                        AddExtraBOMData(node, "capacityused", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "0", quoteStatus);
                        AddExtraBOMData(node, "useassemblycount", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "False", quoteStatus);
                        AddExtraBOMData(node, "maxcapacity", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "0", quoteStatus);
                        // SelectSingleNode matches element names case-sensitively, so these
                        // capitalised names must match the XML exactly. A Sequence of "1" is
                        // skipped, so only later steps produce a Sequence row.
                        AddExtraBOMData(node, "Sequence", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "1", quoteStatus);
                        AddExtraBOMData(node, "PiecesPerHour", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Dept", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Center", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Machine", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Dict", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Resource", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "NumShifts", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "SetupHours", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Optional", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "LeadTime", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Crew", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(node, "Warehouse", bomData, glassNumber, routingName, lineItemID, dtLIOptions , null, quoteStatus);
                        // EstTime, LaborCode and LaborTime of "0" are skipped in the same way as
                        // capacityused and maxcapacity.
                        AddExtraBOMData(node, "EstTime", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "0", quoteStatus);
                        AddExtraBOMData(node, "LaborCode", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "0", quoteStatus);
                        AddExtraBOMData(node, "LaborTime", bomData, glassNumber, routingName, lineItemID, dtLIOptions , "0", quoteStatus);
                    }
                    
                }
            }

            // Parts inherit the assembly's glass number only when GetGlassNumberFromInstruction is
            // set. Otherwise they start at 0.
            ProcessPartsBom(parentMultLevBom.SelectSingleNode("parts"), lineItemID,
               ref dtLIOptions, bomData, groupName, config.GetGlassNumberFromInstruction ? glassNumber : 0, config, quoteStatus);
        }

        /// <summary>
        /// Walks each window under Windows and passes the multilevelbom of each BOMS child on as a
        /// window BOM, so its root-level instructions can supply window numbers. Windows without
        /// BOMS add nothing.
        /// </summary>
        static void ProcessWindowsBOM(XmlNode windowsNode, Guid lineItemID, ref DataTable dtLIOptions, LineItemOptionsConfig Config, int quoteStatus)
        {
            foreach (XmlNode windowNode in windowsNode.ChildNodes)
            {
                XmlNode bomNode = windowNode.SelectSingleNode("BOMS");
                if (bomNode != null)
                {
                    foreach (XmlNode childNode in bomNode.ChildNodes)
                    {
                        // A BOMS child without a multilevelbom passes null here and is skipped.
                        // false marks a window BOM, which allows the glass number to be taken from
                        // the assembly name.
                        ProcessMultiLevBOMNode(childNode.SelectSingleNode("multilevelbom"), lineItemID,
                           ref dtLIOptions, Config, null, false, quoteStatus);
                    }
                }

            }
        }
        /// <summary>
        /// Reads the number after "DLO" in names like "DLO 2" or "DLO 2 Left". Short names,
        /// non-numeric text or any other error return 0, because the catch swallows them.
        /// </summary>
        static int GetGlassNumberFromName(string assemblyName)
        {
            // 0 means no glass number. It is also what every failure in the try block returns.
            int glassNo = 0;
            try
            {
                // A name under three characters makes Substring throw. The catch below turns that
                // into 0.
                if (assemblyName.Substring(0, 3) == "DLO")
                {
                    // Only the first three characters are checked. For example, "DLOX 3" passes
                    // the prefix test, finds the space at index 4, and gives 3.
                    int firstSpace = assemblyName.IndexOf(" ");
                    if (firstSpace > -1)
                    {
                        // The search starts just past the first space, so the second space is
                        // always later than the first one.
                        int secondSpace = assemblyName.IndexOf(" ", firstSpace + 1);
                        string strGlassNo = "";
                        if (secondSpace > -1)
                        {
                            // Length from the first space to the second. Substring and Trim leave
                            // only the token, so "DLO 12 x" gives "12".
                            int strlength = secondSpace - firstSpace;
                            if (strlength > -1)
                            {
                                // Substring starts at the first space itself, so the space is
                                // included and then removed by Trim.
                                strGlassNo = assemblyName.Substring(firstSpace, strlength).Trim();
                            }
                        }
                        else
                        {
                            // With a single space, the rest of the name is used. For example, "DLO
                            // 2" gives " 2", which trims to "2".
                            strGlassNo = assemblyName.Substring(firstSpace).Trim();
                        }

                        // Two spaces in a row give an empty token. For example, "DLO  4" finds
                        // spaces at 3 and 4, cuts one space, trims it to "", and returns 0.
                        if (strGlassNo.Length > 0)
                        {
                            // Text such as "A" makes Convert.ToInt32 throw, and the catch turns
                            // that into a result of 0.
                            glassNo = System.Convert.ToInt32(strGlassNo);
                        }
                    }
                }
            }
            catch { }
            return glassNo;
        }

       /// <summary>
       /// Writes part instructions and extra fields as option rows. With UsePartNameForPartsGroup,
       /// each part gets the group assembly + delimiter + part id. Repeats of the same id get "
       /// (#2)", " (#3)" and so on, while the first keeps the plain name.
       /// </summary>
       static  void ProcessPartsBom(XmlNode partsNode, Guid lineItemID, ref DataTable dtLIOptions, BomInstructionDataList bomData, string groupName, int glassNumber, LineItemOptionsConfig Config, int quoteStatus)
        {
            // Each part that has an id rebuilds its group from this saved assembly name, so part
            // names never stack onto one another.
            string originalGroupName = groupName;
            // Counts how often each full part group name has been seen. The dictionary is local,
            // so the "#n" numbering restarts for every assembly's parts.
            Dictionary<string, int> partsGroupDictionary = new Dictionary<string, int>();

            if (partsNode != null)
            {
                foreach (XmlNode partsNode1 in partsNode.ChildNodes)
                {
                    // Each part starts from the assembly's glass number. A GLASS part overrides it
                    // only for its own rows.
                    int currentGlassNumber = 0;
                    currentGlassNumber = glassNumber;
                    XmlNode partIdNode = partsNode1.SelectSingleNode("id");
                    if (partIdNode != null)
                    {
                        // Trimming happens before the GLASS test and grouping. " glass " therefore
                        // matches GLASS and is grouped under "glass" in its original case.
                        string partId = partIdNode.InnerText.Trim();

                        if (partId.ToUpper() == "GLASS")
                        {
                             // For a part whose id is GLASS, the part value is its glass number. A
                             // missing or non-integer value throws.
                             currentGlassNumber = System.Convert.ToInt32(partsNode1.SelectSingleNode("value").InnerText);
                        }

                        // An id that is empty after trimming is grouped as "UNKNOWN PART". A
                        // missing id node keeps the previous part's group name.
                        if (string.IsNullOrEmpty(partId))
                        {
                            partId = "UNKNOWN PART";
                        }
                        
                        // Without UsePartNameForPartsGroup, the rows of all parts share the
                        // assembly's group name.
                        if (Config.UsePartNameForPartsGroup)
                        {
                            groupName = originalGroupName + Config.BOMGroupNameDelimiter + partId;
                            // Trace, taking "|" as the delimiter, assembly "Frame" and parts
                            // SCREW, SCREW, SCREW: the groups are "Frame|SCREW", "Frame|SCREW
                            // (#2)" and "Frame|SCREW (#3)".
                            if (partsGroupDictionary.ContainsKey(groupName))
                            {
                                int index = partsGroupDictionary[groupName];
                                index++;
                                partsGroupDictionary[groupName] = index;
                                groupName += " (#" + index.ToString() + ")";
                            }
                            else
                                partsGroupDictionary.Add(groupName, 1);
                        }

                    }
                    // Part instructions are written straight away. They take bomData's window
                    // numbers from the assembly and this part's own glass number.
                    XmlNode instructionsNode = partsNode1.SelectSingleNode("instructions");
                    if (instructionsNode != null)
                    {
                        string instructionName, instructionValue;
                        foreach (XmlNode instruction in instructionsNode.ChildNodes)
                        {
                            instructionName = instruction.SelectSingleNode("name").InnerText;
                            instructionValue = instruction.SelectSingleNode("value").InnerText;
                            if (!string.IsNullOrEmpty(instructionName))
                            {
                                if (!string.IsNullOrEmpty(instructionValue) || Config.IncludeEmptyBOMInstructionValues)
                                {
                                    AddLineItemOption(bomData.WindowSetNumber, bomData.WindowNumber, currentGlassNumber, groupName, instructionName, instructionValue, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, bomData.WindowSetID, 2, 0, quoteStatus);
                                }
                            }
                        }
                    }

                    // Parts have only five extra fields, fewer than assemblies. They all use the
                    // part's glass number and group name.
                    if (Config.IncludeBOMOtherPartsData)
                    {
                        AddExtraBOMData(partsNode1, "value", bomData, currentGlassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(partsNode1, "specialorder", bomData, currentGlassNumber, groupName, lineItemID, dtLIOptions , "False", quoteStatus);
                        AddExtraBOMData(partsNode1, "purchased", bomData, currentGlassNumber, groupName, lineItemID, dtLIOptions , "False", quoteStatus);
                        AddExtraBOMData(partsNode1, "warehouselocation", bomData, currentGlassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                        AddExtraBOMData(partsNode1, "description", bomData, currentGlassNumber, groupName, lineItemID, dtLIOptions , null, quoteStatus);
                    }

                }
            }
        }

        /// <summary>
        /// Adds one option row named after the child node, holding its text. The row is skipped
        /// when the node is missing, the text is empty, or the text matches excludeIfValue ignoring
        /// case.
        /// </summary>
        private static void AddExtraBOMData(XmlNode parentNode, string childNodeName, BomInstructionDataList bomData, int glassNumber, string groupName, Guid lineItemID, DataTable dtLIOptions, string excludeIfValue, int quoteStatus)
        {
            // Only the first child with this element name is used. Repeated elements beyond the
            // first are ignored.
            XmlNode node = parentNode.SelectSingleNode(childNodeName);
            if (node != null)
            {
                string value = node.InnerText;
                if (!String.IsNullOrEmpty(value))
                {
                    // In effect a row is written unless excludeIfValue is set and equal to the
                    // value without regard to case. For example, exclude "False" with text "false"
                    // writes nothing.
                    if (string.IsNullOrEmpty(excludeIfValue) || (!String.IsNullOrEmpty(excludeIfValue) && !excludeIfValue.ToUpper().Equals(value.ToUpper())))
                        AddLineItemOption(bomData.WindowSetNumber, bomData.WindowNumber, glassNumber, groupName, childNodeName, value, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, bomData.WindowSetID, 2, 0, quoteStatus);
                }
            }
        }

        /// <summary>
        /// Sorts a root instruction by name, ignoring case. Window, window set and WSID numbers are
        /// stored on bomData, and WSID is also kept as a row. Glass number is stored only when it
        /// is not taken from the assembly name. Every other instruction is kept for output.
        /// Non-integer window numbers make Convert.ToInt32 throw.
        /// </summary>
        private static void AddToBomData(string name, string value, LineItemOptionsConfig config, XmlNode instruction, ref BomInstructionDataList bomData)
        {
            BomInstructionData bomInstructionData;
            // Matching ignores case, so "Window Number" and "WINDOW NUMBER" both set bomData. Any
            // stored Name keeps the spelling from the XML.
            switch (name.ToUpper())
            {
                case "WINDOW NUMBER":
                    // A repeated instruction overwrites the earlier value. Rows are written after
                    // all instructions are read, so the last value counts for every row of the
                    // level.
                    bomData.WindowNumber = System.Convert.ToInt32(value);
                    break;
                case "WINDOWSET NUMBER":
                    bomData.WindowSetNumber = System.Convert.ToInt32(value);
                    break;
                // WSID is the only numeric instruction that is also kept as an output row. Its
                // Instruction node is left null, unlike the default case.
                case "WINDOW WSID":
                    bomData.WindowSetID = System.Convert.ToInt32(value);
                    bomInstructionData = new BomInstructionData();
                    bomInstructionData.Name = name;
                    bomInstructionData.Value = value;
                    bomData.Add(bomInstructionData);
                    break;
                case "GLASS NUMBER":
                    // A null config skips the glass number entirely, as does
                    // GetGlassNumberFromAssemblyName, which leaves bomData.GlassNumber at its
                    // earlier value.
                    if (config != null && !config.GetGlassNumberFromAssemblyName)
                    {
                        //Ignore the glass number from the BOM if we are getting it from the assembly name
                        int glassNo = 0;
                        // A glass number that is not an integer is stored as 0 instead of failing.
                        int.TryParse(value, out glassNo);
                        bomData.GlassNumber = glassNo;
                    }
                    break;
                // Every other name is kept for output together with its XML node, in the order
                // read.
                default:
                    bomInstructionData = new BomInstructionData();
                    bomInstructionData.Name = name;
                    bomInstructionData.Value = value;
                    if (instruction != null)
                    {
                        bomInstructionData.Instruction = instruction;
                    }
                    bomData.Add(bomInstructionData);
                    break;
            }
        }

        /// <summary>
        /// Writes each kept root instruction using the level's final window, window set and WSID
        /// numbers. The list is in instruction order, so the rows follow the XML order.
        /// </summary>
        private static void AddBomToLIOptions(BomInstructionDataList bomData, string groupName,
          Guid lineItemID, ref DataTable dtLIOptions, int quoteStatus, LineItemOptionsConfig config)
        {
            foreach (BomInstructionData dataRow in bomData)
            {
                AddLineItemOption(bomData.WindowSetNumber, bomData.WindowNumber, config.GetGlassNumberFromInstruction ? bomData.GlassNumber : 0, groupName, dataRow.Name, dataRow.Value, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, bomData.WindowSetID, 2, 0, quoteStatus);
            }
        }
        #endregion

        /// <summary>
        /// Finds the configurator type, brand and version of the first line item to open the brand
        /// version connection, then exports all the given lines through it. With no line items, or
        /// no matching row, the -1 values are passed on. A null BrandID gives 0.
        /// </summary>
        public static void AddLineItemOptions(List<Guid> lineItemIDs, XmlDocument unitConfigXML, LineItemOptionsDataAccess LineItemOptionsConnectionInfo,
         LineItemOptionsConfig Config, int quoteStatus, ref bool DeletedExistingLineItemOptions, ref DataTable LineItemOptionsSchema, ref System.Data.SqlClient.SqlDataAdapter LineItemOptionsDataAdapter, ref BrandList AllBrands, AdditionalLoggingInformation AdditionalInfo)
        {
            // These stay -1 when the list is empty, when no row matches, or when a column is null.
            // BrandID is the only one that becomes 0 on null.
            int configuratorType = -1;
            int brandID = -1;
            int versionID = -1;

            if (lineItemIDs.Count > 0)
            {
                // Only the first line item is looked up. Every line in the list is exported
                // through the brand version connection of that first line.
                Guid lineItemID = lineItemIDs[0];

                // Joins each line item to its master to get the configurator type from the line
                // and the brand and version from the master.
                using (System.Data.SqlClient.SqlCommand SQLlineItemMasterInfo = new System.Data.SqlClient.SqlCommand("SELECT LineItems.ConfiguratorType, LineItemMaster.BrandID, LineItemMaster.PKVersion "
                                    + "FROM LineItems WITH(NOLOCK) INNER JOIN LineItemMaster WITH(NOLOCK) ON LineItems.LineItemMasterID = LineItemMaster.LineItemMasterID "
                                    + "WHERE LineItems.LineItemID = @LineItemID", LineItemOptionsConnectionInfo.BraberenOrFENMEROConnection))
                {
                    SQLlineItemMasterInfo.Parameters.AddWithValue("@LineItemID", lineItemID);
                    using (SqlDataReader SQLlineItemMasterInfoReader = SQLlineItemMasterInfo.ExecuteReader())
                    {
                        // Only the first returned row is read. Any further rows are ignored.
                        if (SQLlineItemMasterInfoReader.Read())
                        {
                            if (SQLlineItemMasterInfoReader["ConfiguratorType"] != System.DBNull.Value)
                                configuratorType = System.Convert.ToInt32(SQLlineItemMasterInfoReader["ConfiguratorType"]);
                            if (SQLlineItemMasterInfoReader["BrandID"] != System.DBNull.Value)
                                brandID = System.Convert.ToInt32(SQLlineItemMasterInfoReader["BrandID"]);
                            else
                                brandID = 0;
                            if (SQLlineItemMasterInfoReader["PKVersion"] != System.DBNull.Value)
                                versionID = System.Convert.ToInt32(SQLlineItemMasterInfoReader["PKVersion"]);
                        }
                    }
                }
            }

            // The connection is disposed as soon as this batch's export returns. Passing AllBrands
            // by ref lets the callee replace the caller's list.
            using (System.Data.SqlClient.SqlConnection BrandParadigmPlusVersionConnection = LineItemOptionsConnectionInfo.GetBrandParadigmPlusVersionConnection(versionID, configuratorType, brandID, ref AllBrands))
            {
                AddLineItemOptions(lineItemIDs, unitConfigXML, LineItemOptionsConnectionInfo, Config, quoteStatus, BrandParadigmPlusVersionConnection, ref DeletedExistingLineItemOptions, ref LineItemOptionsSchema, ref LineItemOptionsDataAdapter, AdditionalInfo);
            }
        }

        /// <summary>
        /// Deletes the old option rows once per batch, using the caller's flag. It loads and caches
        /// the schema and adapter on first use, builds rows from the XML, saves them, and then may
        /// save drawing overlays. Timings are added to AdditionalInfo only when it is given.
        /// </summary>
        public static void AddLineItemOptions(List<Guid> lineItemIDs, XmlDocument unitConfigXML, LineItemOptionsDataAccess LineItemOptionsConnectionInfo,
         LineItemOptionsConfig Config, int quoteStatus, System.Data.SqlClient.SqlConnection BrandParadigmPlusVersionConnection, ref bool DeletedExistingLineItemOptions, ref DataTable LineItemOptionsSchema, ref System.Data.SqlClient.SqlDataAdapter LineItemOptionsDataAdapter, AdditionalLoggingInformation AdditionalInfo)
        {
            // Both stopwatches stay null when AdditionalInfo is null. This is why every Start and
            // Stop below is guarded by bUseAdditionalInfo.
            Stopwatch SBProcessing = null;
            Stopwatch SBSQL = null;

            bool bUseAdditionalInfo = AdditionalInfo != null;

            // A null document, or one with no root, also skips the delete. The line items'
            // existing option rows are then left in place.
            if (unitConfigXML != null && unitConfigXML.DocumentElement != null)
            {

                if (bUseAdditionalInfo)
                {
                    SBProcessing = new Stopwatch();
                    SBSQL = new Stopwatch();
                }

                // The caller owns this flag across calls. Once it is set, later calls for the same
                // batch add rows without deleting again.
                if (!DeletedExistingLineItemOptions)
                {
                    // Stopwatch adds up time across repeated Start and Stop pairs, so SBSQL sums
                    // the delete, schema load, save and overlay calls.
                    if (bUseAdditionalInfo)
                        SBSQL.Start();

                    // The delete covers every ID in lineItemIDs in one call, not just the first
                    // line item.
                    LineItemOptionsDataAccess.DeleteLIOptions(LineItemOptionsConnectionInfo.LineItemOptionsConnection, Config.CommandTimeOut, lineItemIDs);

                    if (bUseAdditionalInfo)
                        SBSQL.Stop();

                    // This is set only after the delete returns. If the delete throws, the flag
                    // stays false and a later call deletes again.
                    DeletedExistingLineItemOptions = true;
                }

                // The schema and adapter are loaded once and handed back through ref, so later
                // calls with the same variables reuse them.
                if (LineItemOptionsSchema == null)
                {
                    if (bUseAdditionalInfo)
                        SBSQL.Start();

                    LineItemOptionsDataAccess.GetLIOptionsSchemaInformation(LineItemOptionsConnectionInfo.LineItemOptionsConnection,
                     Config.CommandTimeOut, ref LineItemOptionsSchema, ref LineItemOptionsDataAdapter);

                    if (bUseAdditionalInfo)
                        SBSQL.Stop();
                }

                // Clone copies the columns only, so each call starts with an empty table.
                DataTable dtLIOptions = LineItemOptionsSchema.Clone();

                // AllTablesLocal is the context in which lookups such as LoadQnA and
                // LoadTemplateDisplayName fill names straight away instead of attaching pending
                // lookups to rows. The info is disposed before the rows are saved.
                using (BrandParadigmPlusVersionDatabaseInfo oBrandVersionPPDBInfo = new BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionConnection, BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal))
                {
                    if (bUseAdditionalInfo)
                        SBProcessing.Start();

                    // Only the XML walk counts as processing time here. The schema and delete
                    // calls above count as SQL time.
                    ProcessLineItemOptions(lineItemIDs, unitConfigXML, Config, quoteStatus, oBrandVersionPPDBInfo, dtLIOptions);

                    if (bUseAdditionalInfo)
                        SBProcessing.Stop();
                }
                    
                //Save Options
                if (dtLIOptions.Rows.Count > 0)
                {
                    if (bUseAdditionalInfo)
                        SBSQL.Start();

                    // This runs only when rows were built. If none were, the earlier delete still
                    // stands and these line items are left with no option rows.
                    LineItemOptionsDataAccess.UpdateLineItemOptions(LineItemOptionsConnectionInfo.LineItemOptionsConnection, Config.CommandTimeOut, dtLIOptions);

                    if (bUseAdditionalInfo)
                        SBSQL.Stop();
                }
            }

            // Drawing overlays are saved only for the configured quote status, and even when the
            // XML is null.
            if (Config.ExportLineItemImagesStatus == quoteStatus && Config.ExportLineItemImagesMethod != 0)
            {
                // The IDs are joined into one comma-separated string, which is the form
                // GetLineItemRecords takes.
                string cpLIIDs = string.Empty;

                //Prepare the string of LineItemIDs
                foreach (Guid lineItemID in lineItemIDs)
                {
                    cpLIIDs = cpLIIDs + lineItemID.ToString() + ",";
                }
                // An empty lineItemIDs list leaves the string empty, and the record query and
                // overlays are skipped.
                if (cpLIIDs.Length > 0)
                {
                    // Drop the trailing comma. For example, "a,b," becomes "a,b".
                    cpLIIDs = cpLIIDs.Remove(cpLIIDs.Length - 1);

                    // This empty DataSet is replaced by the one GetLineItemRecords returns.
                    DataSet dsLineItems = new DataSet();

                    if (bUseAdditionalInfo)
                        SBSQL.Start();

                    dsLineItems = LineItemOptionsDataAccess.GetLineItemRecords(LineItemOptionsConnectionInfo.BraberenOrFENMEROConnection, cpLIIDs, Config.CommandTimeOut);

                    if (bUseAdditionalInfo)
                        SBSQL.Stop();

                    // Only the first table of the result is read.
                    if (dsLineItems.Tables.Count > 0)
                    {
                        foreach (DataRow dRow in dsLineItems.Tables[0].Rows)
                        {
                            // A row missing the ID, the hash code or its check digit gets no
                            // overlay.
                            if (dRow["LineItemID"] != System.DBNull.Value &&
                                dRow["UnitDrawingHashCode"] != System.DBNull.Value &&
                                dRow["UnitDrawingHashCodeCheckDigit"] != System.DBNull.Value)
                            {
                                if (bUseAdditionalInfo)
                                    SBProcessing.Start();

                                // LineItemID goes through ToString, so the column may hold either
                                // a Guid or its text form.
                                Guid lineItemID = new Guid(dRow["LineItemID"].ToString());
                                string strHashCode = dRow["UnitDrawingHashCode"].ToString();
                                // Parsing through ToString means the check digit column may be an
                                // integer or integer text. Any other text throws.
                                int iHashCodeCheckDigit = System.Convert.ToInt32(dRow["UnitDrawingHashCodeCheckDigit"].ToString());

                                // Drawing hashes are cached per line item in a static dictionary
                                // for the life of the process. A later change to that line's
                                // drawing keeps the first hash.
                                if (!m_CacheLineItemImageHashCode.ContainsKey(lineItemID))
                                {
                                    // The stored hash is fetched once per line item for the life
                                    // of the process. Later batches read the cached bytes instead
                                    // of querying again.
                                    byte[] imageHashCode = LoadUnitDrawingHash(strHashCode, iHashCodeCheckDigit, LineItemOptionsConnectionInfo.BraberenOrFENMEROConnection, Config.CommandTimeOut);
                                    m_CacheLineItemImageHashCode.Add(lineItemID, imageHashCode);
                                }

                                if (bUseAdditionalInfo)
                                {
                                    SBProcessing.Stop();
                                    // Processing time stops before the save, so the overlay save
                                    // counts only toward SQL time.
                                    SBSQL.Start();
                                }

                                LineItemOptionsDataAccess.SaveLineItemUnitDrawingImageOverlay(LineItemOptionsConnectionInfo.BraberenOrFENMEROConnection, Config, lineItemID, m_CacheLineItemImageHashCode[lineItemID]);

                                if (bUseAdditionalInfo)
                                    SBSQL.Stop();
                            }

                        }
                    }
                }
            }

            // The totals are added to rather than assigned, so one AdditionalLoggingInformation
            // can sum many calls.
            if (bUseAdditionalInfo)
            {
                AdditionalInfo.TotalProcessingTimeInMilliseconds += SBProcessing.ElapsedMilliseconds;
                AdditionalInfo.TotalSQLTimeInMilliseconds += SBSQL.ElapsedMilliseconds;
            }
        }

        /// <summary>
        /// Builds every configured option row from the unit configuration XML into dtLIOptions.
        /// Groupings map windows, window sets and mulls to line items. Only windows listed in a
        /// grouping for one of the requested line items produce window rows.
        /// </summary>
        public static void ProcessLineItemOptions(List<Guid> lineItemIDs, XmlDocument unitConfigXML, LineItemOptionsConfig Config, int quoteStatus, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, DataTable dtLIOptions)
        {
            // Without windowgroupings the mapping lists stay empty. No window has a line item, so
            // no window rows or window set dimension rows are written.
            XmlNode groupingsNode = unitConfigXML.DocumentElement.SelectSingleNode("windowgroupings");

            // These lists map XML IDs to line items. The window loop, the window set dimensions
            // and the mull output read them later.
            WindowLineItemList oWindowLIs = new WindowLineItemList();
            WindowSetLineItemList oWindowSetLIs = new WindowSetLineItemList();
            MullLineItemList oMullLIs = new MullLineItemList();
            if (groupingsNode != null)
            {
                // The first requested grouping becomes the default line item for mulls that have
                // no grouping of their own. This happens only when IncludeMullsWithNoLine is set.
                bool isFirstLine = Config.IncludeMullsWithNoLine;

                #region Process User Config: Groupings Node
                int iWindowGroupIndex = 1;
                foreach (XmlNode windowsGroup in groupingsNode.ChildNodes)
                {
                    // The grouping's line item is the first attribute of its id element. A missing
                    // id or a non-GUID value throws.
                    Guid lineItemID = new Guid(windowsGroup.SelectSingleNode("id").Attributes[0].Value);

                    // Groupings for line items outside the request are skipped entirely, including
                    // their windows, mulls and questions.
                    if (lineItemIDs.Contains(lineItemID))
                    {

                        XmlNode groupingSetNode;
                        groupingSetNode = windowsGroup.SelectSingleNode("windows");
                        if (groupingSetNode != null)
                        {
                            foreach (XmlNode windowNode in groupingSetNode.ChildNodes)
                            {
                                WindowLineItem oWindowLI;

                                oWindowLI = new WindowLineItem();
                                oWindowLI.LineItemID = lineItemID;
                                // A window listed in several groupings gets one entry per
                                // grouping. The window loop later uses only the first match.
                                oWindowLI.WindowID = new Guid(windowNode.SelectSingleNode("id").Attributes[0].Value);

                                oWindowLIs.Add(oWindowLI);
                            }
                        }

                        groupingSetNode = windowsGroup.SelectSingleNode("windowsets");
                        if (groupingSetNode != null)
                        {
                            foreach (XmlNode windowsetNode in groupingSetNode.ChildNodes)
                            {
                                WindowSetLineItem oWindowSetLI;

                                oWindowSetLI = new WindowSetLineItem();
                                oWindowSetLI.LineItemID = lineItemID;
                                oWindowSetLI.WindowSetID = new Guid(windowsetNode.SelectSingleNode("id").Attributes[0].Value);

                                // List order matters. AddMullIDsByLocation picks an entry by
                                // window set position, so entry n is used for the nth window set
                                // in the XML, whatever ID it holds.
                                oWindowSetLIs.Add(oWindowSetLI);
                            }
                        }

                        // Mull groupings are read only when mull data is on. Otherwise oMullLIs
                        // stays empty and has no default line item.
                        if (Config.IncludeMullsData)
                        {
                            groupingSetNode = windowsGroup.SelectSingleNode("mulls");
                            if (groupingSetNode != null)
                            {
                                foreach (XmlNode mullsNode in groupingSetNode.ChildNodes)
                                {
                                    MullLineItem oMullLI;

                                    oMullLI = new MullLineItem();
                                    oMullLI.LineItemID = lineItemID;
                                    oMullLI.MullID = new Guid(mullsNode.SelectSingleNode("id").Attributes[0].Value);

                                    oMullLIs.Add(oMullLI);
                                }
                            }

                            //We need to set the default line item id so that the mull attributes are exported for any mulls that do not have a line item id
                            if (isFirstLine)
                            {
                                // The default comes from the first requested grouping. That
                                // grouping's own mulls are added just before, so they keep their
                                // explicit line item.
                                oMullLIs.DefaultLineItemID = lineItemID;
                                isFirstLine = false;
                            }

                        }

                        if (Config.IncludeWindowGroupingQuestionsData)
                        {
                            groupingSetNode = windowsGroup.SelectSingleNode("questiongroups");
                            if (groupingSetNode != null)
                            {
                                foreach (XmlNode questionsNode in groupingSetNode.ChildNodes)
                                {
                                    // The group name is the first attribute of the name element.
                                    // Groups are written in XML order.
                                    string strGroup = questionsNode.SelectSingleNode("name").Attributes[0].Value;
                                    BackendQuestionType backendQuestionType = BackendQuestionType.Window;
                                    // The parent here is always the windowgrouping node that holds
                                    // questiongroups, so grouping questions use the Wrapping
                                    // lookup whenever that element name matches.
                                    if (groupingSetNode.ParentNode.Name == "windowgrouping")
                                        backendQuestionType = BackendQuestionType.Wrapping;

                                    // Grouping questions carry window set 0, window 0, glass 0,
                                    // window set ID 0, XmlType 1 and subunit -1, so they attach to
                                    // the line item as a whole.
                                    AddQuestions(questionsNode, strGroup, 0, 0, 0, lineItemID, dtLIOptions, 0, 1, 0, Config, -1, backendQuestionType, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);

                                }
                            }
                        }
                    }

                    iWindowGroupIndex++;
                }
                #endregion
            }

            #region Process Windows Config: Mulls Node
            // Mull numbers run on across the top-level mulls and every window set, so each mull
            // number is unique within the document.
            int iMullNumber = 0;
            MullDataList oMulls = null;
            // oMulls stays null when mull data is off. Every later use is guarded by the same
            // flag.
            if (Config.IncludeMullsData)
            {
                // Top-level mulls are read with window set 0 and ID 0, so GetMullData takes each
                // mull's own wsid element instead.
                XmlNode mullsNode = unitConfigXML.DocumentElement.SelectSingleNode("mulls");
                oMulls = new MullDataList();
                GetMullData(mullsNode, ref iMullNumber, ref oMulls, 0, 0, Config, BrandParadigmPlusVersionDatabaseInfo, dtLIOptions, oMullLIs, quoteStatus);
            }
            #endregion

            // windowUnits stays null unless relationships or other window data are wanted.
            // AddWindowData then returns without doing anything.
            WindowUnitList windowUnits = null;
            if (Config.IncludeUnitRelationshipsData || Config.IncludeOtherWindowData)
            {
                windowUnits = new WindowUnitList();
            }

            XmlNode windowsetsNode = unitConfigXML.DocumentElement.SelectSingleNode("windowsets");
            if (windowsetsNode != null)
            {
                // Window numbers run on across window sets and are not reset per set. For example,
                // two sets of three windows give 1 to 6.
                int iWindowSet = 1;
                int iWindowNumber = 1;

                #region Process Windows Config: Windowsets Node
                foreach (XmlNode wsNode in windowsetsNode.ChildNodes)
                {
                    // Each window set needs id, wsname, wsdisplayname and wsid. A missing one
                    // throws before any row for that set is written.
                    Guid gWindowSetID = new Guid(wsNode.SelectSingleNode("id").Attributes[0].Value);
                    string strWindowSetName = wsNode.SelectSingleNode("wsname").Attributes["Value"].Value;
                    string strWindowSetDisplayName = wsNode.SelectSingleNode("wsdisplayname").Attributes["Value"].Value;
                    // wsid must be integer text. This number goes into every row of the set as
                    // WindowSetID.
                    int iWindowSetID = System.Convert.ToInt32(wsNode.SelectSingleNode("wsid").Attributes[0].Value);

                    // The set's mulls are added before its windows are walked, so SetMullPositions
                    // can find them when it looks at each window.
                    if (Config.IncludeMullsData)
                    {
                        GetMullData(wsNode.SelectSingleNode("mulls"), ref iMullNumber, ref oMulls, iWindowSet, iWindowSetID, Config, BrandParadigmPlusVersionDatabaseInfo, dtLIOptions, oMullLIs, quoteStatus);
                        // Called on the window set node itself, using the current window number.
                        // At this point that is the number the set's first window will take.
                        AddMullIDsByLocation(wsNode, iWindowSet, iWindowNumber, oWindowSetLIs, dtLIOptions, iWindowSetID, quoteStatus);
                    }

                    // The window walk runs if any of these flags is set.
                    // IncludeWindowDimensionsData, IncludeSubUnitData or IncludeOtherWindowData
                    // alone do not start it.
                    if (Config.IncludeQuestionsData || Config.IncludeGlassData || Config.IncludeGlassGrilleData ||
                       Config.IncludeGlassQuestionsData || Config.IncludeGrilleApplicationData || Config.IncludeGrillePatternData ||
                       Config.IncludeMullsData || Config.IncludeWindowSequenceIDData || Config.IncludeUnitRelationshipsData)
                    {
                        // A window set without a windows element makes this loop throw on null.
                        XmlNode windowSetWindowsNode = wsNode.SelectSingleNode("windows");
                        foreach (XmlNode windowNode in windowSetWindowsNode.ChildNodes)
                        {
                            Guid gWindowID = new Guid(windowNode.SelectSingleNode("id").Attributes[0].Value);
                            // Runs for every window, whether or not a requested line item owns it.
                            // It picks the line item by window set position and runs even when
                            // mull data is off.
                            AddMullIDsByLocation(windowNode, iWindowSet, iWindowNumber, oWindowSetLIs, dtLIOptions, iWindowSetID, quoteStatus);

                            // A linear search over every grouped window. The first grouping that
                            // lists this window owns its rows.
                            foreach (WindowLineItem oWindowLI in oWindowLIs)
                            {
                                if (oWindowLI.WindowID == gWindowID)
                                {
                                    // -1 marks a top-level window. AddWindowNodeData uses this to
                                    // tell it apart from a subunit.
                                    int iSubUnitNumber = -1;
                                    // Glass numbering starts at 0 for each top-level window.
                                    // Subunits treated as glass continue counting from this
                                    // variable.
                                    int glassNumber = 0;
                                    AddWindowNodeData(windowNode, Config, oWindowLI, dtLIOptions, iWindowSet, iWindowNumber, iWindowSetID,
                                      ref iSubUnitNumber, ref oMulls, ref windowUnits, ref glassNumber, BrandParadigmPlusVersionDatabaseInfo, strWindowSetDisplayName, strWindowSetName, quoteStatus);
                                    break;
                                }
                            }
                            // The window number increases even for windows that no requested line
                            // item owns, so the numbers match positions in the XML.
                            iWindowNumber++;
                        }
                    }

                    if (Config.IncludeWindowSetDimensionsData)
                    {
                        // There is no break after a match, so every grouping that lists this
                        // window set gets its own copy of the dimension rows.
                        foreach (WindowSetLineItem oWindowSetLI in oWindowSetLIs)
                        {
                            if (oWindowSetLI.WindowSetID == gWindowSetID)
                            {
                                if (wsNode.SelectSingleNode("dimensions") != null)
                                {
                                    XmlNode dimensionsNode;
                                    dimensionsNode = wsNode.SelectSingleNode("dimensions");

                                    if (dimensionsNode != null)
                                    {
                                        // Window set dimensions use window 0, glass 0 and subunit
                                        // -1. true selects the window set lookups for backend and
                                        // display names.
                                        AddDimensions(dimensionsNode, "WindowSet Dimensions", iWindowSet, 0, 0, oWindowSetLI.LineItemID, dtLIOptions, iWindowSetID, 1, 0, Config, -1, true, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);
                                    }
                                }
                            }
                        }
                    }

                    iWindowSet++;
                }
                #endregion
            }

            #region Process Mulls with LineItemID
            // Every window has been walked by now, so each mull's neighbour numbers are final when
            // its rows are written.
            if (Config.IncludeMullsData)
            {
                // Mull rows are written last, because SetMullPositions must first see every window
                // to fill in the neighbour numbers.
                AddMullInfo(oMulls, oMullLIs, ref dtLIOptions, quoteStatus, BrandParadigmPlusVersionDatabaseInfo);
            }
            #endregion

            #region Process Relationships
            if (Config.IncludeUnitRelationshipsData)
            {
                // The list is not null here, because this same flag caused it to be created.
                AddUnitRelationships(windowUnits, ref dtLIOptions, quoteStatus);
            }
            #endregion

            #region Process other windows data
            if (Config.IncludeOtherWindowData)
            {
                // Glass number 0 is passed, so all other window data rows carry glass 0.
                AddOtherWindowData(windowUnits, 0, ref dtLIOptions, quoteStatus);
            }
            #endregion
        }

        /// <summary>
        /// Wraps plain line item IDs with empty BOM XML, so every BOM is read from the database.
        /// </summary>
        public static void AddBomLineItemOptions(List<Guid> lineItemIDs, LineItemOptionsDataAccess lineItemOptionsConnectionInfo, LineItemOptionsConfig config, int quoteStatus,
         ref bool deletedExistingLineItemOptions, ref DataTable lineItemOptionsSchema, ref System.Data.SqlClient.SqlDataAdapter lineItemOptionsDataAdapter)
        {
            // An empty BOM XML string makes the second overload fetch each line's BOM with
            // GetBomXML.
            List<LineItemToExtract> lineItems = new List<LineItemToExtract>();
            foreach (Guid lineItemID in lineItemIDs)
                lineItems.Add(new LineItemToExtract(lineItemID, string.Empty));

            // The same IDs serve as both the extract list and the delete list.
            AddBomLineItemOptions(lineItems, lineItemIDs, lineItemOptionsConnectionInfo, config, quoteStatus, ref deletedExistingLineItemOptions, ref lineItemOptionsSchema, ref lineItemOptionsDataAdapter);
        }

        /// <summary>
        /// UseBOMSpecificTables sends the BOMs to the dedicated BOM tables and ignores the
        /// option-table flags. Otherwise the BOMs become option rows, saved per line item, after
        /// one delete for the whole batch.
        /// </summary>
        public static void AddBomLineItemOptions(List<LineItemToExtract> extractList, List<Guid> lineItemIDs, LineItemOptionsDataAccess lineItemOptionsConnectionInfo, LineItemOptionsConfig config, int quoteStatus,
         ref bool deletedExistingLineItemOptions, ref DataTable lineItemOptionsSchema, ref System.Data.SqlClient.SqlDataAdapter lineItemOptionsDataAdapter)
        {
            // Shared across every line of the call. Without AllowMultipleCommonBOMForLineItems,
            // only the first line whose BOM has CommonBOMS gets common BOM rows.
            Boolean bAddedCommonBOM = false;
            string BOMXML;

            if (config.UseBOMSpecificTables == true)
            {
                Dictionary<Guid, BomExtract> bomIDs;
                // This path does not touch the deleted flag, the schema or the adapter.
                AddBomLineItemOptionsToAdditionalTables(extractList, lineItemOptionsConnectionInfo, config,  out bomIDs);
            }
            else
            {
                // The flag is the same one AddLineItemOptions uses, so a batch that already
                // deleted there does not delete again here.
                if (!deletedExistingLineItemOptions)
                {
                    LineItemOptionsDataAccess.DeleteLIOptions(lineItemOptionsConnectionInfo.LineItemOptionsConnection, config.CommandTimeOut, lineItemIDs);
                    deletedExistingLineItemOptions = true;
                }

                foreach (LineItemToExtract lineItem in extractList)
                {

                    Guid LineItemID = lineItem.LineItemID;

                    // A null or empty BOMXML on the item means the BOM is read from the database.
                    // Otherwise the given XML is used as it is.
                    if (string.IsNullOrEmpty(lineItem.BOMXML))
                        BOMXML = RemoteDataAccessSQLStatic.GetBomXML(lineItemOptionsConnectionInfo.BraberenOrFENMEROConnection, config.CommandTimeOut, LineItemID);
                    else
                        BOMXML = lineItem.BOMXML;

                    // An empty BOM string skips the line without adding any rows.
                    if (BOMXML.Length > 0)
                    {
                        XmlDocument unitConfigBomXML = new XmlDocument();
                        // LoadXml throws on malformed XML, which ends the whole call. Lines
                        // handled before it are already saved.
                        unitConfigBomXML.LoadXml(BOMXML);

                        if (unitConfigBomXML.DocumentElement != null)
                        {


                            // The schema is loaded only once a line has a BOM with a root element.
                            if (lineItemOptionsSchema == null)
                            {
                                LineItemOptionsDataAccess.GetLIOptionsSchemaInformation(lineItemOptionsConnectionInfo.LineItemOptionsConnection, config.CommandTimeOut, ref lineItemOptionsSchema, ref lineItemOptionsDataAdapter);
                            }

                            // Each line gets a fresh empty table, so each save holds only that
                            // line's rows.
                            DataTable dtLIOptions = lineItemOptionsSchema.Clone();

                            if (config.AllowMultipleCommonBOMForLineItems || !bAddedCommonBOM)
                            {
                                XmlNode commonBOMsNode = unitConfigBomXML.DocumentElement.SelectSingleNode("CommonBOMS");
                                if (commonBOMsNode != null)
                                {
                                    ProcessCommonBOM(commonBOMsNode, LineItemID, ref dtLIOptions, config, quoteStatus);
                                    // The flag is set whenever a CommonBOMS node exists, even an
                                    // empty one. Later lines then skip their common BOMs.
                                    bAddedCommonBOM = true;
                                }
                            }

                            // Window BOMs are read after common BOMs, so common rows come first in
                            // each line's table.
                            XmlNode windowsNode = unitConfigBomXML.DocumentElement.SelectSingleNode("Windows");
                            if (windowsNode != null)
                            {
                                ProcessWindowsBOM(windowsNode, LineItemID, ref dtLIOptions, config, quoteStatus);
                            }

                            if (dtLIOptions.Rows.Count > 0)
                            {
                                // Saved once per line item, unlike AddLineItemOptions, which saves
                                // once for the whole batch.
                                LineItemOptionsDataAccess.UpdateLineItemOptions(lineItemOptionsConnectionInfo.LineItemOptionsConnection, config.CommandTimeOut, dtLIOptions);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes the hash code and its check digit to LoadHashData under the name
        /// "LoadUnitDrawingHash" and returns the bytes it gives back.
        /// </summary>
        public static byte[] LoadUnitDrawingHash(string HashCode, int CheckDigit, SqlConnection ConnectionObject, int CommandTimeOut)
        {    
            return LineItemOptionsDataAccess.LoadHashData("LoadUnitDrawingHash", HashCode, CheckDigit, ConnectionObject, CommandTimeOut);            
        }

        /// <summary>
        /// For each side of the node that has mulls, writes the first mull as a "Mulls" row. The
        /// row goes to the line item of the window set at that 1-based position, and only if such a
        /// position exists.
        /// </summary>
        private static void AddMullIDsByLocation(XmlNode sourceXml, int iWindowSet, int iWindow, WindowSetLineItemList oWindowSetLIs, DataTable dtLIOptions, int iWindowSetID, int quoteStatus)
        {
            // The sides are checked in this fixed order, giving at most four rows per node.
            List<string> locations = new List<string>(new string[] { "rightmulls", "leftmulls", "topmulls", "bottommulls" });
            
            foreach (string location in locations)
            {
                XmlNode rightMullsNode = sourceXml.SelectSingleNode(location);
                if (rightMullsNode != null)
                {
                    // Drop the trailing "s" to get the child element name. For example,
                    // "rightmulls" becomes "rightmull".
                    string name = location.Substring(0, location.Length - 1);
                    // Only the first mull on each side is written. Any further mulls on that side
                    // produce no row here.
                    XmlNode firstMullNode = rightMullsNode.SelectSingleNode(name);
                    if (firstMullNode != null)
                    {
                        // For example, iWindowSet 2 uses the second window set grouping entry. A
                        // set beyond the list's length gets no row. Rows carry subunit 0, and a
                        // first mull without a Value attribute throws.
                        if (oWindowSetLIs.Count >= iWindowSet && oWindowSetLIs.Count > 0)
                            AddLineItemOption(iWindowSet, iWindow, 0, "Mulls", name, firstMullNode.Attributes["Value"].Value, oWindowSetLIs[iWindowSet - 1].LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, iWindowSetID, 1, 0, 0, 0, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                }
            }
        }

        /// <summary>
        /// Writes questions, dimensions, glass, grille, sequence and unit data for a window or
        /// subunit. A subUnitNumber of -1 marks a top-level window. For a subunit, the glass
        /// numbering and subunit number are put back at the end so the caller's numbering carries
        /// on. Returns whether subunit data was written.
        /// </summary>
        private static bool AddWindowNodeData(XmlNode windowNode, LineItemOptionsConfig optionsConfig, WindowLineItem windowLI, DataTable lineItemOptions, int windowSetNumber, int windowNumber, int windowSetID,
           ref int subUnitNumber, ref MullDataList mullsList, ref WindowUnitList windowUnits, ref int glassNumber, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, string windowsetDisplayName, string windowsetBackendName, int quoteStatus)
        {
            XmlNode childNode;
            // bBypass suppresses this node's glass question, glass and grille data rows. Pane
            // rectangles are still collected.
            bool bBypass = false;
            bool isSubUnit = false;
            // glassNum is the glass number placed on this node's rows. For a subunit it stays 0
            // unless its type is treated as glass.
            int glassNum = 0;
            // Saved copy of the incoming number. A top-level window hands this copy, not its own
            // number, to AddSubUnitInfo.
            int startSubUnitNumber = subUnitNumber;

            bool bAddSubUnitData = false;
            // This is true for a top-level window, despite the name. The top-level window runs its
            // subunits first through AddSubUnitInfo.
            isSubUnit = (subUnitNumber == -1);

            if (isSubUnit)
            {
                // Subunits are walked before the window's own rows. The window's rows still carry
                // -1, because only the copy was advanced.
                bAddSubUnitData = AddSubUnitInfo(windowNode, optionsConfig, windowLI, lineItemOptions, windowSetNumber, windowNumber, windowSetID, ref startSubUnitNumber, ref mullsList, ref windowUnits,
                    ref glassNumber, BrandParadigmPlusVersionDatabaseInfo, windowsetDisplayName, windowsetBackendName, quoteStatus);
            }

            // For a top-level window this is the flag of the last subunit walked. For a subunit it
            // is false here, because subunits do not walk their children at this point.
            bBypass = bAddSubUnitData;
            // When some subunit types count as glass, glass rows for subunits are skipped unless
            // the subunit's type is in that list. A listed subunit takes the next glass number, so
            // that glass gets its own number.
            if (optionsConfig.SubUnitTypesTreatedAsGlassNumbers != null && optionsConfig.SubUnitTypesTreatedAsGlassNumbers.Count > 0 && !isSubUnit)
            {
                // For a subunit the bypass starts on and is lifted only when its type is listed. A
                // subunit without subunittype stays bypassed.
                bBypass = true;
                childNode = windowNode.SelectSingleNode("subunittype");
                if (childNode != null)
                {
                    int subUnitType;
                    // A non-integer type parses to 0, which matches only if 0 is in the list.
                    Int32.TryParse(childNode.Attributes[0].Value, out subUnitType);
                    if(optionsConfig.SubUnitTypesTreatedAsGlassNumbers.Contains(subUnitType))
                    {
                        // glassNumber is shared by all subunits of one window. Two listed subunits
                        // A and B therefore get 1 and 2 in XML order, and the window's own glass
                        // rows are bypassed.
                        glassNumber += 1;
                        bBypass = false;
                        glassNum = glassNumber;
                        bAddSubUnitData = true;
                    }
                }
            }

            if (optionsConfig.IncludeQuestionsData)
            {
                childNode = windowNode.SelectSingleNode("questiongroups");
                if (childNode != null)
                {
                    foreach (XmlNode questionsNode in childNode.ChildNodes)
                    {
                        string strGroup = questionsNode.SelectSingleNode("name").Attributes[0].Value;
                        // Window question rows take glassNum, which is 0 for a top-level window
                        // and the assigned number for a subunit treated as glass.
                        AddQuestions(questionsNode, strGroup, windowSetNumber, windowNumber, glassNum, windowLI.LineItemID, lineItemOptions, windowSetID, 1, 0, optionsConfig, subUnitNumber, BackendQuestionType.Window, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);
                    }
                }
            }

            if (optionsConfig.IncludeWindowDimensionsData)
            {
                XmlNode DimensionsNode = windowNode.SelectSingleNode("dimensions");
                if (DimensionsNode != null)
                {
                    // false selects the unit dimension lookups rather than the window set ones.
                    AddDimensions(DimensionsNode, "Window Dimensions", windowSetNumber, windowNumber, glassNum, windowLI.LineItemID, lineItemOptions, windowSetID, 1, 0, optionsConfig, subUnitNumber, false, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);
                }
            }

            // The glass block runs for any glass or grille flag. Each kind of row then checks its
            // own flag.
            if (optionsConfig.IncludeGlassData || optionsConfig.IncludeGlassGrilleData ||
               optionsConfig.IncludeGlassQuestionsData || optionsConfig.IncludeGrilleApplicationData || optionsConfig.IncludeGrillePatternData)
            {
                // Pane rectangles are collected even when glass rows are bypassed, because grille
                // bars need them to find their pane.
                GlassDataList glassDataList = new GlassDataList();

                childNode = windowNode.SelectSingleNode("glasses");
                if (childNode != null)
                {
                    GlassData glassData;
                    foreach (XmlNode glassNode in childNode.ChildNodes)
                    {
                        // For a top-level window, each pane takes the next number, starting from
                        // 0. For example, two panes give 1 and 2.
                        if (isSubUnit)
                            glassNum++;
                        // For a subunit every pane shares glassNum. For example, a listed subunit
                        // given number 3 with two panes records both panes as 3.
                        glassData = GetGlassData(glassNode, glassNum);
                        glassDataList.Add(glassData);

                        if (optionsConfig.IncludeGlassQuestionsData && !bBypass)
                        {
                            AddQuestions(glassNode, "Glass", windowSetNumber, windowNumber, glassNum, windowLI.LineItemID, lineItemOptions, windowSetID, 1, 0, optionsConfig, subUnitNumber, BackendQuestionType.Window, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);
                        }

                        if (optionsConfig.IncludeGlassData && !bBypass)
                        {
                            // AddData writes only the elements that are present, each as its first
                            // attribute's text.
                            AddData(glassNode, "glassnumber", windowSetNumber, windowNumber, glassNum, "Glass", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, subUnitNumber, quoteStatus);
                            AddData(glassNode, "height", windowSetNumber, windowNumber, glassNum, "Glass", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, subUnitNumber, quoteStatus);
                            AddData(glassNode, "width", windowSetNumber, windowNumber, glassNum, "Glass", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, subUnitNumber, quoteStatus);
                            AddData(glassNode, "shape", windowSetNumber, windowNumber, glassNum, "Glass", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, subUnitNumber, quoteStatus);
                            AddData(glassNode, "facing", windowSetNumber, windowNumber, glassNum, "Glass", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, subUnitNumber, quoteStatus);
                        }

                        if (optionsConfig.IncludeGlassGrilleData && !bBypass)
                        {
                            AddGrilleData(glassNode, windowSetNumber, windowNumber, glassNum, windowLI.LineItemID, ref lineItemOptions, windowSetID, subUnitNumber, quoteStatus);
                        }
                    }
                }

                if (optionsConfig.IncludeGrilleApplicationData)
                {
                    childNode = windowNode.SelectSingleNode("grilleapp");
                    if (childNode != null)
                    {
                        if (childNode.SelectSingleNode("displayname") != null)
                        {
                            string strValue = childNode.SelectSingleNode("displayname").Attributes[0].Value;
                            // The Grille Type row uses glass 0 and subunit as given, with no
                            // lookup.
                            AddLineItemOption(windowSetNumber, windowNumber, 0, "Grille Application", "Grille Type", strValue, windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                        }

                        // Grille application questions use the GrilleApp lookup and glass 0,
                        // whatever pane they concern.
                        AddQuestions(childNode, "Grille Application", windowSetNumber, windowNumber, 0, windowLI.LineItemID, lineItemOptions, windowSetID, 1, 0, optionsConfig, subUnitNumber, BackendQuestionType.GrilleApp, BrandParadigmPlusVersionDatabaseInfo, quoteStatus);
                    }
                }

                if (optionsConfig.IncludeGrillePatternData)
                {
                    childNode = windowNode.SelectSingleNode("grillepattern");
                    // Bar numbers restart at 1 for each window or subunit node and go into
                    // GrilleBarNumber.
                    int grillebarNumber = 0;
                    if (childNode != null)
                    {
                        if (childNode.SelectSingleNode("displayname") != null)
                        {
                            string strDisplayName = childNode.SelectSingleNode("displayname").Attributes[0].Value;
                            AddLineItemOption(windowSetNumber, windowNumber, 0, "Grille Pattern", "Grille Pattern", strDisplayName, windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                        }

                        XmlNode grillebarNodes = childNode.SelectSingleNode("grillebars");
                        // A grillepattern without grillebars makes this loop throw on null.
                        foreach (XmlNode grillebarNode in grillebarNodes.ChildNodes)
                        {
                            // The first bar is 1, because AddLineItemOption leaves GrilleBarNumber
                            // unset for 0.
                            grillebarNumber++;
                            // The bar's midpoint decides which pane it belongs to. A bar outside
                            // every pane is written with glass number 0.
                            int iGlassNumber = GetGlassNumber(grillebarNode, glassDataList); //We need to figure out the glass number for this Grillebar
                            // Each bar gives up to five rows that share its bar number and glass
                            // number.
                            AddData(grillebarNode, "grillebartype", windowSetNumber, windowNumber, iGlassNumber, "Grille Bar", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, grillebarNumber, subUnitNumber, quoteStatus);
                            AddData(grillebarNode, "drawstartx", windowSetNumber, windowNumber, iGlassNumber, "Grille Bar", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, grillebarNumber, subUnitNumber, quoteStatus);
                            AddData(grillebarNode, "drawstarty", windowSetNumber, windowNumber, iGlassNumber, "Grille Bar", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, grillebarNumber, subUnitNumber, quoteStatus);
                            AddData(grillebarNode, "drawendy", windowSetNumber, windowNumber, iGlassNumber, "Grille Bar", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, grillebarNumber, subUnitNumber, quoteStatus);
                            AddData(grillebarNode, "drawendx", windowSetNumber, windowNumber, iGlassNumber, "Grille Bar", windowLI.LineItemID, ref lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, grillebarNumber, subUnitNumber, quoteStatus);
                        }
                    }
                }
            }

            // Mull positions are recorded only for top-level windows. Subunits would otherwise
            // overwrite the neighbours.
            if (optionsConfig.IncludeMullsData & isSubUnit) // we dont want to use the mull positions on the subunits but we need to read the xml so the correct subunit starts on the next window
            {
                SetMullPositions(windowNode, windowNumber, ref mullsList);
            }
            
            // With SkipSeqIDsOnSubUnits only top-level windows write seqid. Otherwise subunits
            // write theirs too.
            if (optionsConfig.IncludeWindowSequenceIDData && (!optionsConfig.SkipSeqIDsOnSubUnits || isSubUnit))
            {
                childNode = windowNode.SelectSingleNode("seqid");
                if (childNode != null)
                {
                    // The seqid row takes glassNum after the pane loop. For a top-level window
                    // with two panes it therefore carries glass number 2.
                    AddLineItemOption(windowSetNumber, windowNumber, glassNum, "seqid", "seqid", childNode.InnerText, windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                }
            }

            if (optionsConfig.IncludeUnitRelationshipsData || optionsConfig.IncludeOtherWindowData)
            {
                // Top-level windows are added after their subunits are walked, in window order.
                // UpdateUnitRelationships relies on this order for left and right links.
                AddWindowData(windowNode, windowSetNumber, windowNumber, windowSetID, windowLI.LineItemID, 
                    ref windowUnits, subUnitNumber, windowsetDisplayName, windowsetBackendName);
            }

            // A top-level window handles its subunits here, which advances subUnitNumber for the
            // caller. A subunit restores the number it was given.
            if (!isSubUnit)
            {
                // A subunit walks its own templates and nested subunits here, continuing from its
                // number. For example, subunit 1 with two nested subunits numbers them 2 and 3.
                // The top-level window instead takes back the advanced copy, so two subunits leave
                // the caller's number at 2.
                AddSubUnitInfo(windowNode, optionsConfig, windowLI, lineItemOptions, windowSetNumber, windowNumber, windowSetID, ref subUnitNumber, ref mullsList, ref windowUnits,
                    ref glassNumber, BrandParadigmPlusVersionDatabaseInfo, windowsetDisplayName, windowsetBackendName, quoteStatus);
            }
            else
                subUnitNumber = startSubUnitNumber;

            // For a top-level window this is the last subunit's flag. For a subunit it is whether
            // its type is treated as glass.
            return bAddSubUnitData;
        }

        /// <summary>
        /// Writes template attributes and then each subunit through AddWindowNodeData. Subunits are
        /// numbered from 1 per window. Subunit unit data goes to a throwaway list, so subunits
        /// never reach unit relationships or other window data.
        /// </summary>
        private static bool AddSubUnitInfo(XmlNode windowNode, LineItemOptionsConfig optionsConfig, WindowLineItem windowLI, DataTable lineItemOptions,
            int windowSetNumber, int windowNumber, int windowSetID, ref int subUnitNumber, ref MullDataList mullsList, ref WindowUnitList windowUnits,
            ref int glassNumber, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, string windowsetDisplayName, string windowsetBackendName, int quoteStatus)
        {
            bool bAddSubUnitData = false;
            // Without IncludeSubUnitData nothing is written and false is returned, so the window's
            // own glass rows are not bypassed.
            if (optionsConfig.IncludeSubUnitData)
            {
                if (optionsConfig.IncludeTemplatesData)
                {
                    XmlNode templatesNode = windowNode.SelectSingleNode("templates");
                    if (templatesNode != null)
                    {
                        // Template rows carry the shared glass counter and the current subunit
                        // number. For a top-level window that is -1, so SubUnitNumber is left
                        // unset.
                        if (BrandParadigmPlusVersionDatabaseInfo.IsValid() && optionsConfig.TranslatePKAttributeIDsToNames)
                        {
                            //We are using the Version conneciton, which means we do not resolve AttributeValues into names because we don;t have all of the template
                            //info... instead we look up AttributeValue from the BrandConfiguratorProduct.  See BrandedParadigmPlusDatabaseContext for more
                            int index = 1;
                            // The index runs 1, 2, 3, 4, then goes back to 2 for baseproducttype.
                            // Product type and base product type therefore use the same display
                            // name lookup.
                            foreach (string nodeName in new List<string>(new string[] {"series", "producttype", "shape", "productconfiguration", "baseproducttype"}))
                            {
                                if (index == 5)
                                    index = 2;
                                string value;
                                BrandedParadigmPlusDatabaseInfo brandedPPDBInfo = null;
                                // A productconfiguration of "0" is exported as "Standard" without
                                // a lookup.
                                if (index == 4 && templatesNode.Attributes[nodeName].Value == "0")
                                    value = "Standard";
                                else
                                {
                                    int attributeValueID;
                                    // A non-integer ID gives an empty name in either context and
                                    // no pending lookup, but the row is still written.
                                    bool idOk = int.TryParse(templatesNode.Attributes[nodeName].Value, out attributeValueID);
                                    if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                        value = idOk ? BrandParadigmPlusVersionDatabaseInfo.LoadTemplateDisplayName(index, attributeValueID) : String.Empty;
                                    else
                                    {
                                        // Without local tables, the name is left empty and filled
                                        // in later from the pending lookup attached to the row.
                                        value = String.Empty;
                                        if (idOk)
                                            brandedPPDBInfo = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.GetTemplateDisplayName, index, attributeValueID);
                                    }
                                }
                                // In this branch the row is written even when the name is empty,
                                // so all five template attributes get a row.
                                AddLineItemOption(windowSetNumber, windowNumber, glassNumber, TEMPLATES, nodeName, value, windowLI.LineItemID,
                                    lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0, subUnitNumber, null, null, string.Empty, string.Empty, string.Empty, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, brandedPPDBInfo);
                                index++;
                            }
                        }
                        else
                        {
                            // Raw attribute values are written in a different order from the
                            // lookup branch. AddAttributeToLIO skips empty values.
                            AddAttributeToLIO(templatesNode, "series", TEMPLATES, windowSetNumber, windowNumber, glassNumber,
                                windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0,
                                subUnitNumber, quoteStatus);
                            AddAttributeToLIO(templatesNode, "producttype", TEMPLATES, windowSetNumber, windowNumber, glassNumber,
                                windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0,
                                subUnitNumber, quoteStatus);
                            AddAttributeToLIO(templatesNode, "baseproducttype", TEMPLATES, windowSetNumber, windowNumber, glassNumber,
                                windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0,
                                subUnitNumber, quoteStatus);
                            AddAttributeToLIO(templatesNode, "productconfiguration", TEMPLATES, windowSetNumber, windowNumber, glassNumber,
                                windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0,
                                subUnitNumber, quoteStatus);
                            AddAttributeToLIO(templatesNode, "shape", TEMPLATES, windowSetNumber, windowNumber, glassNumber,
                                windowLI.LineItemID, lineItemOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0,
                                subUnitNumber, quoteStatus);
                        }
                    }
                }

                XmlNode subunitsNode = windowNode.SelectSingleNode("subunits");
                if (subunitsNode != null)
                {
                    foreach (XmlNode subunitNode in subunitsNode.ChildNodes)
                    {
                        // -1 from a top-level window becomes 0 before the increment, so the first
                        // subunit is numbered 1.
                        if (subUnitNumber < 0)
                            subUnitNumber = 0;
                        subUnitNumber = subUnitNumber + 1;
                        WindowUnitList suWindowUnits = new WindowUnitList();
                        // The result is overwritten on each pass, so only the last subunit's flag
                        // is returned.
                        bAddSubUnitData = AddWindowNodeData(subunitNode, optionsConfig, windowLI, lineItemOptions, windowSetNumber, windowNumber, windowSetID, ref subUnitNumber, ref mullsList, ref suWindowUnits,
                          ref glassNumber, BrandParadigmPlusVersionDatabaseInfo, windowsetDisplayName, windowsetBackendName, quoteStatus);
                    }
                }
            }

            return bAddSubUnitData;
        }

        /// <summary>
        /// Writes one attribute as an option row. An empty value is skipped. A missing attribute
        /// throws.
        /// </summary>
        private static void AddAttributeToLIO(XmlNode mainNode, string attributeName, string questionGroup, 
            int windowSetNumber, int windowNumber, int glassNumber, Guid lineItemID, DataTable lineItemOptions, 
            Guid questionID, Guid answerID, int windowSetID, int xmlType, int grilleBarNumber, int mullNumber,
            int subUnitNumber, int quoteStatus)
        {
            string value = mainNode.Attributes[attributeName].Value;
            if (!string.IsNullOrEmpty(value))
            {
                AddLineItemOption(windowSetNumber, windowNumber, glassNumber, questionGroup, attributeName, value, lineItemID,
                     lineItemOptions, questionID, answerID, windowSetID, xmlType, grilleBarNumber, mullNumber, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
            }
        }

        /// <summary>
        /// Writes one row per visible answered question under questions. Invisible questions are
        /// written only when all are included or their upper-case display name is listed. A
        /// question with no answer text is skipped.
        /// </summary>
        private static void AddQuestions(XmlNode groupNode, string groupName, int windowSet, int window, int glassNumber,
             Guid lineItemID, DataTable dtLIOptions, int windowSetID, int xmlType, int grilleBarNumber, LineItemOptionsConfig Config, int subUnitNumber,
            BackendQuestionType questionType, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, int quoteStatus)
        {
            // A group without a questions element writes nothing.
            if (groupNode.SelectSingleNode("questions") != null)
            {
                string questionGroupBackendName = String.Empty;
                string questionBackendName = String.Empty;
                string answerBackendName = String.Empty;
                foreach (XmlNode questionNode in groupNode.SelectSingleNode("questions").ChildNodes)
                {
                    // Each question needs displayname, visible and id elements. A missing one
                    // throws.
                    string question = questionNode.SelectSingleNode("displayname").Attributes[0].Value;
                    bool bProcess = false;
                    // visible must be text that Convert.ToBoolean accepts, such as "True" or
                    // "False".
                    bool visible = System.Convert.ToBoolean(questionNode.SelectSingleNode("visible").Attributes[0].Value);
                    if (!visible)
                    {
                        // The name is upper-cased before Contains, so "Frame Color" is looked up
                        // as "FRAME COLOR".
                        bProcess = Config.IncludeAllInvisibleQuestions || Config.InvisibleQuestions.Contains(question.ToUpper());
                    }
                    if (visible || bProcess)
                    {
                        string answerName = "";
                        // An empty result means there is no currentanswerid child. AnswerID is
                        // then left unset on the row.
                        string answerID = GetNodeAttribute(questionNode, "currentanswerid");
                        Guid AnswerId;
                        if (answerID.Length > 0)
                            AnswerId = new Guid(answerID);
                        else
                            AnswerId = Guid.Empty;
                        Guid questionID = new Guid(questionNode.SelectSingleNode("id").Attributes[0].Value);
                        // The answer text is taken in this order: answer name (unless string
                        // values are preferred), then the string value, then the float value
                        // unless it is "-1", then the answer name when string values are
                        // preferred.
                        if (!Config.UseStringValueAnswerName)
                        {
                            XmlNode xmlNode = questionNode.SelectSingleNode("answername");
                            // The answer name is trimmed here, but not in the later fallback when
                            // string values are preferred.
                            if (xmlNode != null && xmlNode.Attributes[0].Value != null)
                                answerName = xmlNode.Attributes[0].Value.Trim();
                        }

                        if (answerName.Length == 0)
                        {
                            XmlNode xmlNode = questionNode.SelectSingleNode("currentstringvalue");
                            if (xmlNode != null && xmlNode.Attributes[0].Value.Trim().Length > 0)
                                answerName = xmlNode.Attributes[0].Value;
                            else
                            {
                                xmlNode = questionNode.SelectSingleNode("currentfloatvalue");
                                // A float value of "-1" counts as unanswered. Other float text is
                                // taken, so "2.5" becomes the answer, and empty text still leaves
                                // the answer empty.
                                if (xmlNode != null && xmlNode.Attributes[0].Value.Trim() != "-1")
                                    answerName = xmlNode.Attributes[0].Value;
                                else if (Config.UseStringValueAnswerName)
                                {
                                    xmlNode = questionNode.SelectSingleNode("answername");
                                    if (xmlNode != null && xmlNode.Attributes[0].Value.Trim().Length > 0)
                                        answerName = xmlNode.Attributes[0].Value;
                                }
                            }
                        }

                        BrandedParadigmPlusDatabaseInfo brandedPPDatabaseInfo = null;
                        BrandedParadigmPlusDatabaseInfoType brandedPPDatabaseInfoType = BrandedParadigmPlusDatabaseInfoType.None;
                        // The names are reset for each question, so one question's backend names
                        // never carry over to the next.
                        questionGroupBackendName = String.Empty;
                        questionBackendName = String.Empty;
                        answerBackendName = String.Empty;
                        // Backend names need both the PopulateBackendName flag and valid version
                        // info.
                        if(Config.PopulateBackendName && BrandParadigmPlusVersionDatabaseInfo.IsValid())
                        {
                            switch(questionType)
                            {
                                case BackendQuestionType.GrilleApp:
                                    brandedPPDatabaseInfoType = BrandedParadigmPlusDatabaseInfoType.LoadQnA_GL;
                                    break;
                                case BackendQuestionType.Window:
                                    brandedPPDatabaseInfoType = BrandedParadigmPlusDatabaseInfoType.LoadQnA_XQ;
                                    break;
                                case BackendQuestionType.Wrapping:
                                    brandedPPDatabaseInfoType = BrandedParadigmPlusDatabaseInfoType.LoadQnA_XG;
                                    break;
                            }
                            // WindowsetLayout keeps None here, so those questions get no backend
                            // names.
                            if (brandedPPDatabaseInfoType != BrandedParadigmPlusDatabaseInfoType.None)
                            {
                                // With local tables the three names are filled now. Otherwise a
                                // pending lookup is built and AddLineItemOption attaches it to the
                                // row.
                                if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                    BrandParadigmPlusVersionDatabaseInfo.LoadQnA(brandedPPDatabaseInfoType, questionID, AnswerId, ref questionGroupBackendName, ref questionBackendName, ref answerBackendName);
                                else
                                    brandedPPDatabaseInfo = new BrandedParadigmPlusDatabaseInfo(brandedPPDatabaseInfoType, questionID, AnswerId);
                            }
                        }

                        // The lookup above runs before this check, so an unanswered question still
                        // triggers a lookup but gets no row.
                        if (answerName.Length > 0)
                        {
                            int? commonLogicValue = null;
                            bool? visibleValue = null;
                            if (Config.IncludeQuestionVisibility)
                                visibleValue = visible;
                            if (Config.IncludeQuestionCommonLogicValue)
                            {
                                XmlNode commonLogicValueNode = questionNode.SelectSingleNode("commonlogicvalue");
                                // Convert.ToInt32 throws on non-integer text.
                                if (commonLogicValueNode != null && commonLogicValueNode.Attributes != null && commonLogicValueNode.Attributes.Count > 0)
                                    commonLogicValue = System.Convert.ToInt32(commonLogicValueNode.Attributes[0].Value);
                            }
                            // Mull number 0 and the given subunit number. XmlType and bar number
                            // come from the caller.
                            AddLineItemOption(windowSet, window, glassNumber, groupName, question, answerName, lineItemID, dtLIOptions, questionID, AnswerId, windowSetID, xmlType, grilleBarNumber, 0, subUnitNumber, visibleValue, commonLogicValue,  questionGroupBackendName, questionBackendName, answerBackendName, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, brandedPPDatabaseInfo);
                        }
                    }
                }
            }


        }

        /// <summary>
        /// Writes dimension values as option rows. The question and answer IDs are always empty.
        /// Backend names come from the window set or unit dimension lookup. When
        /// LookupDimensionDisplayNameInDB is set, an extra "&lt;question&gt; - Display Name" row is
        /// added.
        /// </summary>
        private static void AddDimensions(XmlNode groupNode, string groupName, int windowSet, int window, int glassNumber,
            Guid lineItemID, DataTable dtLIOptions, int windowSetID, int xmlType, int grilleBarNumber, LineItemOptionsConfig Config, int subUnitNumber,
            bool windowSetDimensions, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, int quoteStatus)
        {
            string strQuestion, answerName;
            bool bShouldProcess, visible;

            if (groupNode != null)
            {
                foreach (XmlNode questionNode in groupNode.ChildNodes)
                {
                    strQuestion = "";
                    answerName = "";
                    if (questionNode.SelectSingleNode("displayname") != null)
                        strQuestion = questionNode.SelectSingleNode("displayname").Attributes[0].Value;
                    bShouldProcess = false;
                    // Every dimension needs a visible element with Boolean text.
                    visible = System.Convert.ToBoolean(questionNode.SelectSingleNode("visible").Attributes[0].Value);
                    if (!visible && strQuestion.Length > 0)
                    {
                        // Without a display name, an invisible dimension is never exported. An
                        // empty name cannot match the invisible-question list.
                        bShouldProcess = Config.IncludeAllInvisibleQuestions || Config.InvisibleQuestions.Contains(strQuestion.ToUpper());
                    }
                    if (visible || bShouldProcess)
                    {
                        if (questionNode.SelectSingleNode("value") != null)
                            answerName = questionNode.SelectSingleNode("value").Attributes[0].Value;

                        if (strQuestion.Length > 0 && answerName.Length > 0)
                        {
                            int? commonLogicValue = null;
                            bool? visibleValue = null;
                            XmlNode currAnswerIDNode;
                            if (Config.IncludeQuestionVisibility)
                                visibleValue = visible;
                            if (Config.IncludeQuestionCommonLogicValue)
                            {
                                currAnswerIDNode = questionNode.SelectSingleNode("commonlogicvalue");
                                if (currAnswerIDNode != null && currAnswerIDNode.Attributes != null && currAnswerIDNode.Attributes.Count > 0)
                                    commonLogicValue = System.Convert.ToInt32(currAnswerIDNode.Attributes[0].Value);
                            }

                            //For Dimensions, we do not normally populate BackendName data--we instead populate the "Display Name" data from NamedDimensionValue--which means
                            //we need to do custom work
                            BrandedParadigmPlusDatabaseInfo brandedPPDatabaseInfo = null;
                            string questionGroupBackendName = String.Empty;
                            string questionBackendName = String.Empty;
                            string answerBackendName = String.Empty;
                            if (Config.PopulateBackendName && BrandParadigmPlusVersionDatabaseInfo.IsValid())
                            {
                                // id is read only when backend names are wanted, so a dimension
                                // without id throws only in that case.
                                Guid questionID = new Guid(questionNode.SelectSingleNode("id").Attributes[0].Value);
                                Guid AnswerId = Guid.Empty;
                                currAnswerIDNode = questionNode.SelectSingleNode("currentanswerid");
                                if (currAnswerIDNode != null)
                                    AnswerId = new Guid(currAnswerIDNode.Attributes[0].Value);

                                // windowSetDimensions picks LoadQnA_WD. Otherwise LoadQnA_SD is
                                // used for unit dimensions.
                                BrandedParadigmPlusDatabaseInfoType brandedPPDatabaseInfoType = windowSetDimensions 
                                    ? BrandedParadigmPlusDatabaseInfoType.LoadQnA_WD : BrandedParadigmPlusDatabaseInfoType.LoadQnA_SD;
                                if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                    BrandParadigmPlusVersionDatabaseInfo.LoadQnA(brandedPPDatabaseInfoType, questionID, AnswerId, ref questionGroupBackendName, ref questionBackendName, ref answerBackendName);
                                else
                                    brandedPPDatabaseInfo = new BrandedParadigmPlusDatabaseInfo(brandedPPDatabaseInfoType, questionID, AnswerId);
                            }
                            // The question group backend name is always passed empty here, even
                            // when LoadQnA has filled one.
                            AddLineItemOption(windowSet, window, glassNumber, groupName, strQuestion, answerName, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowSetID, xmlType, grilleBarNumber, 0, subUnitNumber, visibleValue, commonLogicValue, String.Empty, questionBackendName, answerBackendName, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, brandedPPDatabaseInfo);

                            if (Config.LookupDimensionDisplayNameInDB)
                            {
                                currAnswerIDNode = questionNode.SelectSingleNode("currentanswerid");
                                if (currAnswerIDNode != null)
                                {
                                    brandedPPDatabaseInfo = null;
                                    // The display name row is added only when there is a
                                    // currentanswerid. Its question is, for example, "Width -
                                    // Display Name".
                                    BrandedParadigmPlusDatabaseInfoType type = windowSetDimensions ? BrandedParadigmPlusDatabaseInfoType.GetDimensionDisplayName_WSD : BrandedParadigmPlusDatabaseInfoType.GetDimensionDisplayName_UD;
                                    Guid displayAnswerID = new Guid(currAnswerIDNode.Attributes[0].Value);
                                    string dimDisplayName;
                                    if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                        dimDisplayName = BrandParadigmPlusVersionDatabaseInfo.LoadDimensionAnswerDisplayName(type, displayAnswerID);
                                    else
                                    {
                                        dimDisplayName = string.Empty;
                                        brandedPPDatabaseInfo = new BrandedParadigmPlusDatabaseInfo(type, displayAnswerID);
                                    }

                                    // In the disconnected context the name is empty but a pending
                                    // lookup exists, so the row is still added and filled in
                                    // later.
                                    if (!String.IsNullOrEmpty(dimDisplayName) || brandedPPDatabaseInfo != null)
                                        AddLineItemOption(windowSet, window, glassNumber, groupName, strQuestion + " - Display Name", dimDisplayName, lineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowSetID, xmlType, grilleBarNumber, 0, subUnitNumber, visibleValue, commonLogicValue, String.Empty, String.Empty, String.Empty, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, brandedPPDatabaseInfo);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Records the neighbour window numbers for each mull. The window a mull lies right of
        /// becomes its LeftWindowNumber, and so on. For each mull, the first window that fills a
        /// side keeps it.
        /// </summary>
        private static void SetMullPositions(XmlNode windowNode, int windowNumber, ref MullDataList mullsList)
        {
            //We need to set the left, right, top and bottom window numbers for a mull
            XmlNode mullsNode = windowNode.SelectSingleNode("rightmulls");
            if (mullsNode != null)
            {
                foreach (XmlNode mullNode in mullsNode.ChildNodes)
                {
                    // Each child's first attribute is the mull's GUID.
                    Guid mID = new Guid(mullNode.Attributes[0].Value);
                    // A linear search. Mulls not yet in the list are ignored.
                    foreach (MullData mull in mullsList)
                    {
                        // Trace: window 1 lists mull M in rightmulls and window 2 lists M in
                        // leftmulls, so M gets LeftWindowNumber 1 and RightWindowNumber 2.
                        if (mull.ID == mID && mull.LeftWindowNumber == 0)
                        {
                            mull.LeftWindowNumber = windowNumber;
                            break;
                        }
                    }
                }
            }
            mullsNode = windowNode.SelectSingleNode("leftmulls");
            if (mullsNode != null)
            {
                foreach (XmlNode mullNode in mullsNode.ChildNodes)
                {
                    Guid mID = new Guid(mullNode.Attributes[0].Value);
                    foreach (MullData mull in mullsList)
                    {
                        if (mull.ID == mID && mull.RightWindowNumber == 0)
                        {
                            mull.RightWindowNumber = windowNumber;
                            break;
                        }
                    }
                }
            }
            mullsNode = windowNode.SelectSingleNode("topmulls");
            if (mullsNode != null)
            {
                foreach (XmlNode mullNode in mullsNode.ChildNodes)
                {
                    Guid mID = new Guid(mullNode.Attributes[0].Value);
                    foreach (MullData mull in mullsList)
                    {
                        // A mull in a window's topmulls lies above that window, so the window is
                        // recorded as the mull's bottom neighbour.
                        if (mull.ID == mID && mull.BottomWindowNumber == 0)
                        {
                            mull.BottomWindowNumber = windowNumber;
                            break;
                        }
                    }
                }
            }
            mullsNode = windowNode.SelectSingleNode("bottommulls");
            if (mullsNode != null)
            {
                foreach (XmlNode mullNode in mullsNode.ChildNodes)
                {
                    Guid mID = new Guid(mullNode.Attributes[0].Value);
                    foreach (MullData mull in mullsList)
                    {
                        // A mull in a window's bottommulls lies below it, so the window becomes
                        // the mull's top neighbour.
                        if (mull.ID == mID && mull.TopWindowNumber == 0)
                        {
                            mull.TopWindowNumber = windowNumber;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds each mull not already in the list and gives it the next running number across the
        /// whole document. A repeated mull ID is skipped, so its first occurrence decides its
        /// window set and values.
        /// </summary>
        private static void GetMullData(XmlNode mullsNode, ref int mullNumber, ref MullDataList mulls, 
            int windowSetNumber, int windowSetID, LineItemOptionsConfig config, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, 
            DataTable dtLIOptions, MullLineItemList mullLineItemList, int quoteStatus)
        {
            if (mullsNode != null)
            {
                MullData mull;
                foreach (XmlNode mullNode in mullsNode.ChildNodes)
                {
                    // mullid's first attribute must be a GUID.
                    Guid gMullID = new Guid(mullNode.SelectSingleNode("mullid").Attributes[0].Value);

                    // Top-level mulls are read first, so a mull listed both there and in a window
                    // set keeps its top-level reading.
                    if (!mulls.Exists(delegate(MullData mullFromMullList)
                    {
                        return (mullFromMullList.ID == gMullID);
                    }))
                    {
                        // Only new mulls take a number, so repeats do not use one up.
                        mullNumber++;

                        mull = new MullData();
                        mull.Number = mullNumber;
                        mull.ID = gMullID;
                        mull.WindowSetNumber = windowSetNumber;
                        // value and mulltype are required and must be numeric. Missing or bad text
                        // throws.
                        mull.Value = System.Convert.ToDouble(mullNode.SelectSingleNode("value").Attributes[0].Value);
                        mull.Type = System.Convert.ToInt32(mullNode.SelectSingleNode("mulltype").Attributes[0].Value);
                        // Inside a window set, the set's ID wins. Top-level mulls use their own
                        // wsid, or 0 if they have none.
                        if (windowSetID > 0)
                            mull.WindowSetID = windowSetID;
                        else
                        {
                            XmlNode xmlNode = mullNode.SelectSingleNode("wsid");
                            if (xmlNode != null)
                                mull.WindowSetID = System.Convert.ToInt32(xmlNode.Attributes[0].Value);
                            else
                                mull.WindowSetID = 0;
                        }

                        // A missing orientation becomes 0. A missing height or width keeps the
                        // MullData default.
                        XmlNode childNode = mullNode.SelectSingleNode("mullorientation");
                        if (childNode != null)
                            mull.Orientation = System.Convert.ToInt32(childNode.Attributes[0].Value);
                        else
                            mull.Orientation = 0;

                        childNode = mullNode.SelectSingleNode("height");
                        if (childNode != null)
                            mull.Height = System.Convert.ToDouble(childNode.Attributes[0].Value);

                        childNode = mullNode.SelectSingleNode("width");
                        if (childNode != null)
                            mull.Width = System.Convert.ToDouble(childNode.Attributes[0].Value);

                        childNode = mullNode.SelectSingleNode("answername");
                        if (childNode != null)
                            mull.Name = childNode.Attributes[0].Value;

                        childNode = mullNode.SelectSingleNode("currentanswerid");
                        if (childNode != null)
                        {
                            mull.CurrentAnswerID = childNode.Attributes[0].Value;
                            // The name is looked up in the database only when answername was
                            // missing or empty and LookupMullNameInDB is set.
                            if (String.IsNullOrEmpty(mull.Name) && config.LookupMullNameInDB)
                            {
                                Guid AnswerId = new Guid(mull.CurrentAnswerID);
                                if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                    mull.Name = BrandParadigmPlusVersionDatabaseInfo.LoadMullValueDisplayName(AnswerId);
                                else
                                {
                                    mull.Name = string.Empty;
                                    // The pending lookup stays on the mull until AddMullInfo
                                    // writes the "mull name" row and attaches it.
                                    mull.NeededBrandedPPDBInfo = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.LoadMullValueDisplayName, AnswerId);
                                }
                            }
                        }

                        childNode = mullNode.SelectSingleNode("selectedmulloption");
                        // Read by attribute name. The option is skipped when the Name attribute is
                        // missing.
                        if (childNode != null && childNode.Attributes["Name"] != null)
                            mull.SelectedMullOption = childNode.Attributes["Name"].Value;

                        childNode = mullNode.SelectSingleNode("visualindicator");
                        if (childNode != null)
                            mull.VisualIndicator = childNode.Attributes[0].Value;

                        if (config.IncludeMullQA)
                        {
                            // Mull questions go to the line item from the grouping, or to the
                            // default line item. If there is neither, the ID is empty.
                            Guid gLineItemID = mullLineItemList.GetLineItemID(mull.ID);

                            // Questions sit under xmullquestions and then questions. If either
                            // level is missing, they are skipped.
                            childNode = mullNode.SelectSingleNode("xmullquestions");
                            if (childNode != null)
                                childNode = childNode.SelectSingleNode("questions");
                            if (childNode != null)
                            {
                                foreach (XmlNode questionNode in childNode.ChildNodes)
                                {
                                    string attributeValue = string.Empty;
                                    string value = string.Empty;
                                    string questionBackendName = string.Empty;
                                    string question;

                                    // displayname and questionid are required for every mull
                                    // question.
                                    question = questionNode.SelectSingleNode("displayname").Attributes[0].Value;
                                    Guid questionID = new Guid(questionNode.SelectSingleNode("questionid").Attributes[0].Value);
                                    // backendname is required only when PopulateBackendName is
                                    // set.
                                    if (config.PopulateBackendName)
                                        questionBackendName = questionBackendName = questionNode.SelectSingleNode("backendname").Attributes[0].Value;
                                    XmlNode answerNode = questionNode.SelectSingleNode("currentanswer");
                                    if (answerNode != null)
                                    {
                                        //A mull QA will be added into the database as the answer, so we added it using a different function
                                        int intCurrAnswerID = int.Parse(answerNode.Attributes[0].Value);
                                        value = questionNode.SelectSingleNode("currentanswername").Attributes[0].Value;
                                        BrandedParadigmPlusDatabaseInfo brandedPPDatabaseInfo = null;
                                        if (config.PopulateBackendName && BrandParadigmPlusVersionDatabaseInfo.IsValid())
                                        {
                                            if (BrandParadigmPlusVersionDatabaseInfo.Context == BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal)
                                                attributeValue = BrandParadigmPlusVersionDatabaseInfo.LoadMullAnswer(intCurrAnswerID);
                                            else
                                                brandedPPDatabaseInfo = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.LoadQnA_MullValue, intCurrAnswerID);
                                        }
                                        // Mull question rows use window 0, glass 0, subunit -1 and
                                        // the mull's number. They are written during parsing,
                                        // before AddMullInfo runs.
                                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, value, gLineItemID, dtLIOptions, questionID, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, -1, null, null, String.Empty, questionBackendName, attributeValue, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, brandedPPDatabaseInfo);                                      
                                    }
                                    else
                                    {
                                        answerNode = questionNode.SelectSingleNode("currentstringvalue");
                                        if (answerNode != null)
                                            value = answerNode.Attributes[0].Value;

                                        // With no currentanswer, the string value or an empty
                                        // answer is written, and attributeValue stays empty.
                                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, value, gLineItemID, dtLIOptions, questionID, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, -1, null, null, String.Empty, questionBackendName, attributeValue, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, null);
                                        
                                    }
                                }
                            }
                        }
                        // Added after its questions are written, so the Exists check only sees
                        // mulls that were fully read earlier.
                        mulls.Add(mull);
                    }
                }
            }
        }

        /// <summary>
        /// Stores a pane's rectangle as a start corner plus width and height. For example, start
        /// (10,20) with size 30x40 ends at (40,60).
        /// </summary>
        private static GlassData GetGlassData(XmlNode glassNode, int glassNumber)
        {
            double iHeight = 0;
            double iWidth = 0;

            GlassData glassData = new GlassData();
            glassData.GlassNumber = glassNumber;
            // startx, starty, width and height are all required. A missing one throws.
            glassData.StartX = System.Convert.ToDouble(glassNode.SelectSingleNode("startx").Attributes[0].Value);
            glassData.StartY = System.Convert.ToDouble(glassNode.SelectSingleNode("starty").Attributes[0].Value);

            iWidth = System.Convert.ToDouble(glassNode.SelectSingleNode("width").Attributes[0].Value);
            iHeight = System.Convert.ToDouble(glassNode.SelectSingleNode("height").Attributes[0].Value);

            glassData.EndX = glassData.StartX + iWidth;
            glassData.EndY = glassData.StartY + iHeight;
            return glassData;
        }

        /// <summary>
        /// Returns the number of the first pane that holds the bar's midpoint, or 0 if none does.
        /// </summary>
        private static int GetGlassNumber(XmlNode grillebar, GlassDataList glasses)
        {
            int glassNumber = 0;

            double startX = System.Convert.ToDouble(grillebar.SelectSingleNode("drawstartx").Attributes[0].Value);
            double startY = System.Convert.ToDouble(grillebar.SelectSingleNode("drawstarty").Attributes[0].Value);
            double endX = System.Convert.ToDouble(grillebar.SelectSingleNode("drawendx").Attributes[0].Value);
            double endY = System.Convert.ToDouble(grillebar.SelectSingleNode("drawendy").Attributes[0].Value);

            // For example, a bar from (0,50) to (100,50) has midpoint (50,50). With pane 1 at
            // 0–100 by 0–60, the bar gets glass 1.
            double middleX = (startX + endX) / 2;
            double middleY = (startY + endY) / 2;

            // A midpoint on a shared edge matches both panes and takes the earlier pane in list
            // order.
            foreach (GlassData glass in glasses)
            {
                if (glass.ContainsGrille(middleX, middleY))
                {
                    glassNumber = glass.GlassNumber;
                    break;
                }
            }

            return glassNumber;
        }

        /// <summary>
        /// Writes the named child's first attribute as one row, with the child's name as the
        /// question. A missing child adds nothing, and the mull number is 0.
        /// </summary>
        private static void AddData(XmlNode node, string questionName, int windowSet, int window, int glassNumber, 
            string group, Guid lineItemID, ref DataTable dtLIOptions, Guid questionID, Guid answerID, 
            int windowSetID, int xmlType, int grilleBarNumber, int subUnitNumber, int quoteStatus)
        {
            if (node.SelectSingleNode(questionName) != null)
            {
                string answerName = node.SelectSingleNode(questionName).Attributes[0].Value;
                AddLineItemOption(windowSet, window, glassNumber, group, questionName, answerName, lineItemID, 
                    dtLIOptions, questionID, answerID, windowSetID, xmlType, grilleBarNumber, 0, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
            }
        }

        /// <summary>
        /// Writes each gds entry as a "Grille Data" row. The value is its s text, or its f text
        /// when s is empty. The key is its n text. Entries with no value are skipped.
        /// </summary>
        private static void AddGrilleData(XmlNode node, int windowSet, int window, int glassNumber, 
            Guid lineItemID, ref DataTable dtLIOptions, int windowSetID, int subUnitNumber, int quoteStatus)
        {
            XmlNode childNode = node.SelectSingleNode("GrilleData");
            if (childNode != null)
            {
                XmlNode gds = childNode.SelectSingleNode("gds");
                if (gds != null)
                {
                    foreach (XmlNode grilleNode in gds.ChildNodes)
                    {
                        string strValue = "";
                        XmlNode textNode = grilleNode.SelectSingleNode("s");
                        if (textNode != null)
                        {
                            strValue = textNode.InnerText;
                        }

                        if (strValue.Length == 0)
                        {
                            XmlNode format = grilleNode.SelectSingleNode("f");
                            if (format != null)
                            {
                                strValue = format.InnerText;
                            }
                        }

                        if (strValue.Length > 0)
                        {
                            string strKey = "";
                            // A missing n gives an empty question, but the row is still written.
                            XmlNode key = grilleNode.SelectSingleNode("n");
                            if (key != null)
                            {
                                strKey = key.InnerText;
                            }

                            AddLineItemOption(windowSet, window, glassNumber, "Grille Data", strKey, strValue, lineItemID,
                                dtLIOptions, Guid.Empty, Guid.Empty, windowSetID, 1, 0, 0, subUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes the position, value, type, orientation and size rows for each mull that has a
        /// line item. Mulls with no line item are left out.
        /// </summary>
        private static void AddMullInfo(MullDataList mulls, MullLineItemList mullLineItems, ref DataTable dtLIOptions, int quoteStatus, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo)
        {
            String mullPosition;
            String question;
            Guid gLineItemID;
            foreach (MullData mull in mulls)
            {
                mullPosition = GenerateMullPosition(mull);
                // Mulls come out in the order they were first read, so rows follow their running
                // numbers.
                gLineItemID = mullLineItems.GetLineItemID(mull.ID);
                if (gLineItemID != Guid.Empty)
                {
                    // A mull with no recorded neighbour gets no position row.
                    if (mullPosition.Length > 0)
                    {
                        question = "mullposition";
                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mullPosition, gLineItemID, 
                            dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                    question = "value";
                    // ToString uses the current culture, so decimal separators depend on the
                    // system settings.
                    AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Value.ToString(), gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);

                    question = "mulltype";
                    AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Type.ToString(), gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);

                    question = "mullorientation";
                    AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Orientation.ToString(), gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);

                    question = "height";
                    AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Height.ToString(), gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);

                    question = "width";
                    AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Width.ToString(), gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);

                    // The name row is also written when the name is empty but a pending lookup
                    // exists to fill it.
                    if (!String.IsNullOrEmpty(mull.Name) || mull.NeededBrandedPPDBInfo != null)
                    {
                        question = "mull name";
                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.Name, gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, -1, null, null, String.Empty, String.Empty, String.Empty, quoteStatus, BrandParadigmPlusVersionDatabaseInfo, mull.NeededBrandedPPDBInfo);
                    }

                    if (!String.IsNullOrEmpty(mull.SelectedMullOption))
                    {
                        question = "mull option";
                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.SelectedMullOption, gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }

                    if (!String.IsNullOrEmpty(mull.VisualIndicator))
                    {
                        question = "visual indicator";
                        AddLineItemOption(mull.WindowSetNumber, 0, 0, "Mulls", question, mull.VisualIndicator, gLineItemID, dtLIOptions, Guid.Empty, Guid.Empty, mull.WindowSetID, 1, 0, mull.Number, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                }
            }
        }

        /// <summary>
        /// The shorter overloads fill in defaults: mull 0, subunit -1 (not written), no visibility
        /// or logic value, and no pending lookup.
        /// </summary>
        private static void AddLineItemOption(int windowSet, int window, int glassNumber, string group, 
          string question, string answer, Guid lineItemID, DataTable dtLIOptions, Guid questionID, Guid answerID, 
          int windowSetID, int xmlType, int grilleBarNumber, int quoteStatus)
        {
            AddLineItemOption(windowSet, window, glassNumber, group, question, answer, lineItemID, dtLIOptions, questionID, answerID,
                windowSetID, xmlType, grilleBarNumber, 0, string.Empty, string.Empty, string.Empty, quoteStatus);
        }

        private static void AddLineItemOption(int windowSet, int window, int glassNumber, string group,
            string question, string answer, Guid lineItemID, DataTable dtLIOptions, 
            Guid questionID, Guid answerID, int windowSetID, int xmlType, int grilleBarNumber, int mullNumber, string questionGroupBackendName, string questionBackendName, string answerBackendName, int quoteStatus)
        {
            // Adds subunit -1, so SubUnitNumber is left unset.
            AddLineItemOption(windowSet, window, glassNumber, group, question, answer, lineItemID, dtLIOptions, questionID, answerID,
                windowSetID, xmlType, grilleBarNumber, mullNumber, -1, questionGroupBackendName, questionBackendName, answerBackendName, quoteStatus);
        }

        private static void AddLineItemOption(int windowSet, int window, int glassNumber, string group,
          string question, string answer, Guid lineItemID, DataTable dtLIOptions, 
          Guid questionID, Guid answerID, int windowSetID, int xmlType, int grilleBarNumber, int mullNumber,
          int subUnitNumber, string questionGroupBackendName, string questionBackendName, string answerBackendName, int quoteStatus)
        {
            // Adds null visibility and logic value, with no version info or pending lookup.
            AddLineItemOption(windowSet, window, glassNumber, group, question, answer, lineItemID, dtLIOptions, questionID, answerID, 
                windowSetID, xmlType, grilleBarNumber, mullNumber, subUnitNumber, null, null, questionGroupBackendName, questionBackendName, answerBackendName, quoteStatus, null, null);
        }

        /// <summary>
        /// Adds one option row with a new ID. Group and question are cut to 100 characters and the
        /// answer to 8000. Empty question and answer IDs, and zero bar or mull numbers, are left
        /// unset. SubUnitNumber, Visible, CommonLogicValue and CreationTimeStamp are written only
        /// if the target table has those columns.
        /// </summary>
        private static void AddLineItemOption(int windowSet, int window, int glassNumber, string group,
            string question, string answer, Guid lineItemID, DataTable dtLIOptions,
            Guid questionID, Guid answerID, int windowSetID, int xmlType, int grilleBarNumber, int mullNumber,
            int subUnitNumber, bool? visible, int? commonlogicvalue, 
            string questionGroupBackendName, string questionBackendName, string answerBackendName, 
            int quoteStatus, BrandParadigmPlusVersionDatabaseInfo BrandParadigmPlusVersionDatabaseInfo, BrandedParadigmPlusDatabaseInfo BrandedPPDatabaseInfo)
        {
            DataRow row;

            row = dtLIOptions.NewRow();
            // Each row gets a new GUID, so adding the same data twice gives two rows.
            row["ID"] = Guid.NewGuid();
            row["lineItemID"] = lineItemID;
            row["WindowSetNumber"] = windowSet;
            row["WindowNumber"] = window;
            row["glassNumber"] = glassNumber;
            // Remove(100) keeps the first 100 characters. For example, a 120-character group keeps
            // characters 0 to 99.
            if (group.Length > 100)
                row["QuestionGroup"] = group.Remove(100);
            else
                row["QuestionGroup"] = group;

            if (question.Length > 100)
                row["question"] = question.Remove(100);
            else
                row["question"] = question;

            if (answer.Length > 8000)
                row["answer"] = answer.Remove(8000);
            else
                row["answer"] = answer;

            // Columns not set here keep their DataColumn default.
            if (questionID != Guid.Empty)
                row["QuestionID"] = questionID;
            if (answerID != Guid.Empty)
                row["AnswerID"] = answerID;
            row["WindowSetID"] = windowSetID;
            row["XmlType"] = xmlType;
            if (grilleBarNumber > 0)
                row["GrilleBarNumber"] = grilleBarNumber;
            if (mullNumber > 0)
            {
                row["MullNumber"] = mullNumber;
            }
            // Only values above -1 are written. 0 from callers like AddMullIDsByLocation is stored
            // as 0.
            if (subUnitNumber > -1 && row.Table.Columns.Contains("SubUnitNumber"))
            {
                row["SubUnitNumber"] = subUnitNumber;
            }
            // Visible and CommonLogicValue are set to DBNull explicitly when no value is given.
            if (row.Table.Columns.Contains("Visible"))
            {
                if (visible.HasValue)
                    row["Visible"] = Convert.ToBoolean(visible.Value);
                else
                    row["Visible"] = DBNull.Value;
            }

            if (row.Table.Columns.Contains("CommonLogicValue"))
            {
                if (commonlogicvalue.HasValue)
                    row["CommonLogicValue"] = System.Convert.ToInt32(commonlogicvalue.Value);
                else
                    row["CommonLogicValue"] = DBNull.Value;
            }
            // Empty backend names are stored as DBNull rather than as empty text.
            if (String.IsNullOrEmpty(questionGroupBackendName))
                row["QuestionGroupBackendName"] = DBNull.Value;
            else
                row["QuestionGroupBackendName"] = questionGroupBackendName;
            if (String.IsNullOrEmpty(questionBackendName))
                row["QuestionBackendName"] = DBNull.Value;
            else
                row["QuestionBackendName"] = questionBackendName;
            if (String.IsNullOrEmpty(answerBackendName))
                row["AnswerBackendName"] = DBNull.Value;
            else
                row["AnswerBackendName"] = answerBackendName;
            row["QuoteStatus"] = quoteStatus;

            // DateTime.Now is local time, read separately for each row.
            if (row.Table.Columns.Contains("CreationTimeStamp"))
                row["CreationTimeStamp"] = DateTime.Now;

            dtLIOptions.Rows.Add(row);

            if (BrandedPPDatabaseInfo != null)
            {
                // The lookup is attached after the row is added, so the version info can fill in
                // names on that same row later.
                BrandParadigmPlusVersionDatabaseInfo.AddInfo(BrandedPPDatabaseInfo, row);
            }
        }

        /// <summary>
        /// Builds the option table columns for use without a database schema. CommonLogicValue is
        /// short here even though an int is assigned to it.
        /// </summary>
        public static DataTable GetLineItemOptionsDataTableForDisconnectedContext()
        {
            // Names such as "Question" differ in case from the "question" that AddLineItemOption
            // uses. DataRow lookups by name fall back to a case-insensitive match, so both forms
            // work.
            return new DataTable()
            {
                Columns =
                {
                    {"ID", typeof(Guid)},
                    {"lineItemID", typeof(Guid)},
                    {"WindowSetNumber", typeof(int)},
                    {"WindowNumber", typeof(int)},
                    {"glassNumber", typeof(int)},
                    {"QuestionGroup", typeof(string)},
                    {"Question", typeof(string)},
                    {"Answer", typeof(string)},
                    {"QuestionID", typeof(Guid)},
                    {"AnswerID", typeof(Guid)},
                    {"WindowSetID", typeof(int)},
                    {"XmlType", typeof(int)},
                    {"GrilleBarNumber", typeof(int)},
                    {"MullNumber", typeof(int)},
                    {"SubUnitNumber", typeof(int)},
                    {"Visible", typeof(bool)},
                    {"CommonLogicValue", typeof(short)},
                    {"QuestionGroupBackendName", typeof(string)},
                    {"QuestionBackendName", typeof(string)},
                    {"AnswerBackendName", typeof(string)},
                    {"QuoteStatus", typeof(int)},
                    {"CreationTimeStamp", typeof(DateTime)}
                }
            };
        }

        /// <summary>
        /// Joins the neighbour windows into text. For example, a mull with windows on its left and
        /// right becomes "Right of window 1; Left of window 2".
        /// </summary>
        private static string GenerateMullPosition(MullData mull)
        {
            // Parts are joined with "; " in left, right, bottom, top order. For example,
            // TopWindowNumber 3 alone gives "Below window 3".
            string mullPosition = "";
            if (mull.LeftWindowNumber > 0)
                mullPosition = "Right of window " + mull.LeftWindowNumber.ToString();
            if (mull.RightWindowNumber > 0)
            {
                if (mullPosition.Length > 0)
                {
                    mullPosition = mullPosition + "; ";
                }
                mullPosition = mullPosition + "Left of window " + mull.RightWindowNumber.ToString();
            }
            if (mull.BottomWindowNumber > 0)
            {
                if (mullPosition.Length > 0)
                {
                    mullPosition = mullPosition + "; ";
                }
                mullPosition = mullPosition + "Above of window " + mull.BottomWindowNumber.ToString();
            }
            if (mull.TopWindowNumber > 0)
            {
                if (mullPosition.Length > 0)
                {
                    mullPosition = mullPosition + "; ";
                }
                mullPosition = mullPosition + "Below window " + mull.TopWindowNumber.ToString();
            }

            return mullPosition;
        }

        /// <summary>
        /// Collects a unit's size, position and descriptive fields for relationship and
        /// other-window output. Subunit type and name are read only for subunits, meaning
        /// subUnitNumber is above -1.
        /// </summary>
        private static void AddWindowData(XmlNode windowNode, int windowSet, int window, int windowSetID, Guid lineItemID,
         ref WindowUnitList windowUnits, int subUnitNumber, string windowsetDisplayName, string windowsetBackendName)
        {
            // A null list makes this do nothing.
            if (windowUnits != null)
            {
                WindowUnit windowUnit = new WindowUnit();
                windowUnit.WindowNumber = window;
                windowUnit.WindowSetNumber = windowSet;
                windowUnit.WindowSetID = windowSetID;
                windowUnit.LineItemID = lineItemID;
                // Width and startx feed the top-bottom overlap test. A missing element leaves the
                // value at the WindowUnit default.
                XmlNode childNode = windowNode.SelectSingleNode("width");
                if (childNode != null)
                    windowUnit.Width = System.Convert.ToDouble(childNode.Attributes[0].Value);

                childNode = windowNode.SelectSingleNode("startx");
                if (childNode != null)
                    windowUnit.StartX = System.Convert.ToDouble(childNode.Attributes[0].Value);

                childNode = windowNode.SelectSingleNode("producttype");
                if (childNode != null)
                    windowUnit.ProductType = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("seriesid");
                if (childNode != null)
                    windowUnit.SeriesID = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("windowlocation");
                if (childNode != null)
                    windowUnit.WindowLocation = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("height");
                if (childNode != null)
                    windowUnit.Height = System.Convert.ToDouble(childNode.Attributes[0].Value);

                childNode = windowNode.SelectSingleNode("shortdescription");
                if (childNode != null)
                    windowUnit.ShortDescription = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("facing");
                if (childNode != null)
                    windowUnit.Facing = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("windowtype");
                if (childNode != null)
                    windowUnit.WindowType = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("visualindicator");
                if (childNode != null)
                    windowUnit.VisualIndicator = childNode.Attributes[0].Value;

                childNode = windowNode.SelectSingleNode("numberofunits");
                if (childNode != null)
                {
                    int i = 0;
                    // A non-integer count becomes 0 and so later gives no "Number of Units" row.
                    int.TryParse(childNode.Attributes[0].Value, out i);
                    windowUnit.NumberOfUnits = i;
                }
                
                // -1 for a top-level window carries into relationship and window data rows, where
                // it leaves SubUnitNumber unset.
                windowUnit.SubUnitNumber = subUnitNumber;
                if (subUnitNumber > -1)
                {
                    childNode = windowNode.SelectSingleNode("subunittype");
                    if (childNode != null)
                        windowUnit.SubUnitType = childNode.Attributes[0].Value;

                    childNode = windowNode.SelectSingleNode("subunitname");
                    if (childNode != null)
                        windowUnit.SubUnitName = childNode.Attributes[0].Value;
                }

                windowUnit.WindowsetBackendName = windowsetBackendName;
                windowUnit.WindowsetDisplayName = windowsetDisplayName;

                windowUnits.Add(windowUnit);
            }
        }

        /// <summary>
        /// Fills neighbour numbers with UpdateUnitRelationships, then writes one "Unit
        /// Relationships" row for each side above 0. The answer is the neighbour's window number,
        /// for example "Right Relationship" = "4".
        /// </summary>
        private static void AddUnitRelationships(WindowUnitList windowUnits, ref DataTable dtLIOptions, int quoteStatus)
        {
            // Relationships need at least two units.
            if (windowUnits.Count > 1)
            {
                UpdateUnitRelationships(ref windowUnits);

                string strRelationshipType;
                foreach (WindowUnit windowUnit in windowUnits)
                {
                    if (windowUnit.LeftWindow > 0)
                    {
                        strRelationshipType = "Left Relationship";
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, 0, "Unit Relationships", strRelationshipType,
                            windowUnit.LeftWindow.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                    if (windowUnit.RightWindow > 0)
                    {
                        strRelationshipType = "Right Relationship";
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, 0, "Unit Relationships", strRelationshipType,
                            windowUnit.RightWindow.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                    if (windowUnit.TopWindow > 0)
                    {
                        strRelationshipType = "Top Relationship";
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, 0, "Unit Relationships", strRelationshipType,
                            windowUnit.TopWindow.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                    if (windowUnit.BottomWindow > 0)
                    {
                        strRelationshipType = "Bottom Relationship";
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, 0, "Unit Relationships", strRelationshipType,
                            windowUnit.BottomWindow.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                    }
                }
            }
        }

        /// <summary>
        /// Writes non-empty descriptive fields and positive numbers for each unit. All rows use the
        /// given glass number, which is always 0.
        /// </summary>
        private static void AddOtherWindowData(WindowUnitList windowUnits, int glassNumber, ref DataTable dtLIOptions, int quoteStatus)
        {
            //Add other window data
            if (windowUnits.Count > 0)
            {

                foreach (WindowUnit windowUnit in windowUnits)
                {
                    // The string fields are assumed to default to empty rather than null.
                    // Otherwise Length would throw for units with missing nodes.
                    if (windowUnit.ProductType.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Product Type", windowUnit.ProductType, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.SeriesID.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Series ID", windowUnit.SeriesID, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.WindowLocation.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Window Location", windowUnit.WindowLocation, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.ShortDescription.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Short Description", windowUnit.ShortDescription, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.WindowType.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Window Type", windowUnit.WindowType, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.Facing.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Facing", windowUnit.Facing, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    // Zero and negative sizes give no row.
                    if (windowUnit.Height > 0d)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Height", windowUnit.Height.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.Width > 0d)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Width", windowUnit.Width.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.NumberOfUnits > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Number of Units", windowUnit.NumberOfUnits.ToString(), windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                    
                    // Subunit type and name are read only for subunits, so top-level windows get
                    // no rows for them.
                    if (windowUnit.SubUnitType.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Subunit Type", windowUnit.SubUnitType, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (windowUnit.SubUnitName.Length > 0)
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Subunit Name", windowUnit.SubUnitName, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if(!String.IsNullOrEmpty(windowUnit.WindowsetBackendName))
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Windowset Backend Name", windowUnit.WindowsetBackendName, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (!String.IsNullOrEmpty(windowUnit.WindowsetDisplayName))
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Windowset Display Name", windowUnit.WindowsetDisplayName, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);

                    if (!String.IsNullOrEmpty(windowUnit.VisualIndicator))
                        AddLineItemOption(windowUnit.WindowSetNumber, windowUnit.WindowNumber, glassNumber, WINDOW_DATA, "Visual Indicator", windowUnit.VisualIndicator, windowUnit.LineItemID, dtLIOptions, Guid.Empty, Guid.Empty, windowUnit.WindowSetID, 1, 0, 0, windowUnit.SubUnitNumber, string.Empty, string.Empty, string.Empty, quoteStatus);
                }
            }
        }

        /// <summary>
        /// Units that follow each other in the list and share a window set are linked left to
        /// right. A unit is linked above another when its window set number is one lower and their
        /// horizontal spans overlap. Each unit keeps the first match found for each side.
        /// </summary>
        private static void UpdateUnitRelationships(ref WindowUnitList windowUnits)
        {
            #region calculate relationship between units from left to right
            // Only neighbours in the list are linked. For example, units 1, 2, 3 in set 1 give 1 a
            // right link to 2, 2 links to 1 and 3, and 3 a left link to 2.
            for (int i = 0; i < windowUnits.Count - 1; i++)
            {
                if (windowUnits[i].WindowSetNumber == windowUnits[i + 1].WindowSetNumber)
                {
                    windowUnits[i].RightWindow = windowUnits[i + 1].WindowNumber;
                    windowUnits[i + 1].LeftWindow = windowUnits[i].WindowNumber;
                }
            }
            #endregion

            #region calculate relationship between units from top to bottom
            double rightEly = 0;
            for (int i = 0; i < windowUnits.Count; i++)
            {
                // rightEly is the right edge of unit i, found as StartX plus Width.
                rightEly = windowUnits[i].StartX + windowUnits[i].Width;

                for (int j = 0; j < windowUnits.Count; j++)
                {
                    // Spans must overlap strictly, so touching edges do not count. For example, i
                    // at 0–30 in set 1 and j at 20–50 in set 2 overlap: i gets TopWindow j, and j
                    // gets BottomWindow i.
                    if (windowUnits[i].WindowSetNumber == windowUnits[j].WindowSetNumber - 1 &&
                     (windowUnits[j].StartX + windowUnits[j].Width) > windowUnits[i].StartX &&
                      rightEly > windowUnits[j].StartX)
                    {
                        // A side already filled keeps its first match.
                        if (windowUnits[i].TopWindow == 0)
                        {
                            windowUnits[i].TopWindow = windowUnits[j].WindowNumber;
                        }
                        if (windowUnits[j].BottomWindow == 0)
                        {
                            windowUnits[j].BottomWindow = windowUnits[i].WindowNumber;
                        }
                    }
                }
            }
            #endregion

        }

        /// <summary>
        /// Returns the first attribute of the named child, or an empty string when the child is
        /// missing.
        /// </summary>
        private static string GetNodeAttribute(XmlNode questionNode, string answerName)
        {
            string strValue = "";
            XmlNode childNode = questionNode.SelectSingleNode(answerName);
            if (childNode != null)
            {
                // The child must have at least one attribute, or this throws.
                strValue = childNode.Attributes[0].Value;
            }
            return strValue;
        }

        /// <summary>
        /// Hash cache keyed by line item. It is static and never cleared, and there is no locking
        /// around it.
        /// </summary>
        static Dictionary<Guid, byte[]> m_CacheLineItemImageHashCode = new Dictionary<Guid, byte[]>();
    }
}
