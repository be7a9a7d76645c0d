/*
 * Works on rating rows in a SQL Server database in several steps. It fills a code remainder and
 * twelve extra codes on NFRCRatingsDynamic rows for each product line and saves the changed rows.
 * It caches value-to-ID maps from the NFRCRatingsUnique tables and builds matching lists of
 * staging load and save column names. It also sends a configuration's record lines to one of four
 * writers and compares byte arrays. The recompute and load methods report to a progress dialog and
 * stop between steps when the background worker has a cancellation pending.
 */
using ABI.iGrid2015;
using ZALDETIA.Labeling.BusinessLayer;
using ZALDETIA.Programs.Infrastructure.PK3Models;
using ZALDETIA.Services;
using ProductGroups;
using PKToolsBusinessLogic;
using PKToolsDataAccess;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;

namespace WeltaRiaEditor
{
  public static class NFRCHelper
  {
    /// <summary>
    /// For each product line, loads its rows into one reused table. It applies that line's rules
    /// where there are any and writes the remainder and ExtraCode1 to ExtraCode12 into each row.
    /// Then it saves the changed rows through the progress dialog using the adapter set up below.
    /// </summary>
    public static void RecomputeExtraCodesForLocalDatabaseForNFRC(FormThreadedProgressDialog progressForm,
                                                                  SqlConnection brandPPConn,
                                                                  NFRCConfiguration configuration,
                                                                  List<string> productLines,
                                                                  BackgroundWorker backgroundWorker,
                                                                  EditorAppObject editorAppObject)
    {
      progressForm.SetMessageLabel("Calculating extra codes");
      progressForm.ReportProgress(0);

      SqlCommand commandForStagingTable = brandPPConn.CreateCommand();
      // The always-false filter returns no rows but fills the table's schema, so the adapter and
      // command builder know the columns before any real query runs.
      commandForStagingTable.CommandText = "SELECT * FROM NFRCRatingsDynamic WHERE 1 = 0";

      DataTable tableForStaging = new DataTable();
      SqlDataAdapter adapterForStaging = new SqlDataAdapter(commandForStagingTable);
      adapterForStaging.Fill(tableForStaging);
      // Creating the builder is enough: it supplies the update commands the adapter uses when rows
      // are saved, though the variable is not read again.
      SqlCommandBuilder builderForStaging = new SqlCommandBuilder(adapterForStaging);

      List<ManufacturerProductCodeRule> manufacturerProductCodeRules = configuration.ManufacturerProductCodeRules;
      // Caches rules per full product line string; a null entry means the line has no rules, so a
      // repeated line neither queries again nor applies an empty list.
      Dictionary<string, List<ManufacturerProductCodeRule>> productLineRules = new Dictionary<string, List<ManufacturerProductCodeRule>>();

      PKToolsCustomLogic customLogic = null;

      // Custom logic is loaded only when both the assembly and class names are configured. If the
      // class is not found, CreateInstance returns null and the rules run without custom logic.
      // Initialize is called before AfterInitialization.
      if (!string.IsNullOrEmpty(editorAppObject.Config.PKToolsCustomLogicAssembly) && !string.IsNullOrEmpty(editorAppObject.Config.PKToolsCustomLogicClass))
      {
        Assembly customLogicAssembly = Assembly.Load(editorAppObject.Config.PKToolsCustomLogicAssembly);
        customLogic = (PKToolsCustomLogic)customLogicAssembly.CreateInstance(editorAppObject.Config.PKToolsCustomLogicClass);

        if (customLogic != null)
        {
          customLogic.Initialize(editorAppObject.Config);
          customLogic.AfterInitialization();
        }
      }

      // Thirteen null slots because the copy loop below reads indices 1 to 12 and leaves index 0
      // unused. A line without rules therefore gets DBNull in every ExtraCode column.
      string[] nullValues = new string[13];

      foreach (string productLine in productLines)
      {
        progressForm.SetMessageLabel("Calculating extra codes for product line " + productLine);
        progressForm.ReportProgress(0);

        // Text before the first dash, e.g. "123-A" gives "123"; a line with no dash is used whole.
        string productLineNumber = productLine.Split('-')[0];

        if (!productLineRules.TryGetValue(productLine, out List<ManufacturerProductCodeRule> rulesForProductLine))
        {
          rulesForProductLine = ManufacturerProductCodeRule.GetRulesForProductLine(manufacturerProductCodeRules, productLineNumber, productLine);
          rulesForProductLine = rulesForProductLine.Count == 0 ? null : rulesForProductLine;
          productLineRules[productLine] = rulesForProductLine;
        }

        // Drops the previous product line's rows so the fill below holds only this line's rows and
        // the save touches nothing else.
        tableForStaging.Clear();

        commandForStagingTable.CommandText = "SELECT * FROM NFRCRatingsDynamic WHERE CPDNumber LIKE @productLinePattern";
        commandForStagingTable.Parameters.Clear();
        // Matches CPD numbers that start with the product line and a dash, e.g. "123-A" matches
        // "123-A-0007" but not "123-AB-0007".
        commandForStagingTable.Parameters.AddWithValue("@productLinePattern", productLine + "-%");
        adapterForStaging.Fill(tableForStaging);

        int totalCount = tableForStaging.Rows.Count;
        int currentCount = 0;

        if (totalCount > 0)
        {
          foreach (DataRow row in tableForStaging.Rows)
          {
            object mpcAsObject = row["ManufacturerProductCode"];
            // A database null MPC is treated as an empty string before rules are applied.
            string manufacturerProductCode = mpcAsObject == DBNull.Value ? string.Empty : mpcAsObject.ToString();

            string workingManufacturerProductCode;
            string[] extraCodeValues;

            if (rulesForProductLine != null)
            {
              ManufacturerProductCodeRuleData ruleData = new ManufacturerProductCodeRuleData(manufacturerProductCode, customLogic, row, tableForStaging);
              ruleData.ApplyRules(rulesForProductLine);

              // A null remainder from the rules is stored as an empty string, not as DBNull.
              workingManufacturerProductCode = ruleData.WorkingManufacturerProductCode ?? string.Empty;
              extraCodeValues = ruleData.ExtraCodeValues;
            }
            else
            {
              workingManufacturerProductCode = manufacturerProductCode;
              extraCodeValues = nullValues;
            }

            row["ManufacturerProductCodeRemainder"] = workingManufacturerProductCode;

            for (int i = 1; i <= 12; i++)
            {
              // Any array from the rules must have at least 13 elements, since index 12 is read.
              string extraCodeValue = extraCodeValues[i];
              // A null extra code is written as DBNull so the column is cleared rather than set to
              // text.
              row["ExtraCode" + i.ToString()] = extraCodeValue != null ? (object)extraCodeValue : DBNull.Value;
            }

            currentCount++;
            // Integer percent, e.g. row 3 of 7 gives 300 / 7 = 42; the totalCount check above
            // keeps this from dividing by zero.
            progressForm.ReportProgress(currentCount * 100 / totalCount);
          }
        }

        progressForm.ReportProgress(100);

        // totalCount is reused to count only the rows whose state marks them for saving; when it
        // stays zero, the save step is skipped.
        totalCount = 0;

        foreach (DataRow row in tableForStaging.Rows)
        {
          if (row.RowState == DataRowState.Modified || row.RowState == DataRowState.Added || row.RowState == DataRowState.Deleted)
          {
            totalCount++;
          }
        }

        if (totalCount > 0)
        {
          progressForm.SetMessageLabel("Saving extra codes for product line " + productLine);
          progressForm.DoProgressBarForDataTableUpdate(tableForStaging, totalCount, adapterForStaging);
        }

        // Cancellation is checked only after a product line has been saved. Lines already
        // processed keep their written changes.
        if (backgroundWorker.CancellationPending)
        {
          return;
        }
      }
    }

    /// <summary>
    /// First adds new entries to the unique-value tables, then caches one map set per base name: 14
    /// named fields plus ExtraCode1 to ExtraCode12, i.e. 26 keys. If cancelled midway, it returns
    /// the dictionary filled so far, so callers may find keys missing.
    /// </summary>
    public static Dictionary<string, UniqueValuesMapSet> LoadUniqueEntriesForNFRC(FormThreadedProgressDialog progressForm, SqlConnection brandPPConn, List<string> productLines, BackgroundWorker backgroundWorker, NFRCTableInfo tableInfoForNFRC)
    {
      Dictionary<string, UniqueValuesMapSet> uniqueValuesMaps = new Dictionary<string, UniqueValuesMapSet>();

      progressForm.SetMessageLabel("Adding new entries to unique values tables");
      NFRCTableImport.AddNewEntriesToUniqueValuesTables(brandPPConn, productLines, tableInfoForNFRC, true, progressForm, backgroundWorker);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      progressForm.SetMessageLabel("Caching unique value ID mappings");

      // Keys are base names, the same ones GetNFRCRatingsStagingBaseName produces, so GapFill1 to
      // GapFill7 all look up the single "GapFill" map.
      LoadUniqueValues(uniqueValuesMaps, "CPDManufacturerIdentifier", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "CPDIACode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "GapFill", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "GapFillPct", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "TintCode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "SpacerCode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "GridCode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "FrameCode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "SashCode", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "DoorDescription", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "DoorCoreFill", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "DoorSubstructure", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "DoorSkinMaterial", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      LoadUniqueValues(uniqueValuesMaps, "DoorPanelMaterial", brandPPConn);

      if (backgroundWorker.CancellationPending)
      {
        return uniqueValuesMaps;
      }

      for (int i = 1; i <= 12; i++)
      {
        LoadUniqueValues(uniqueValuesMaps, "ExtraCode" + i.ToString(), brandPPConn);

        if (backgroundWorker.CancellationPending)
        {
          return uniqueValuesMaps;
        }
      }

      return uniqueValuesMaps;
    }

    /// <summary>
    /// Fixed column order: 8 leading fields, panes and thicknesses 8 each, gap widths, fills and
    /// fill percents 7 each, 16 emissivity surfaces, 13 frame and door fields, 12 extra codes and
    /// ExtraFields, 87 names in all.
    /// </summary>
    public static List<string> GetNFRCStagingLoadColumns()
    {
      List<string> loadColumns = new List<string>();
      loadColumns.Add("CPDNumber");
      loadColumns.Add("GRPID");
      loadColumns.Add("ManufacturerProductCode");
      loadColumns.Add("ManufacturerProductCodeRemainder");
      loadColumns.Add("UFactor");
      loadColumns.Add("SHGC");
      loadColumns.Add("VT");
      loadColumns.Add("CR");

      for (int i = 1; i <= 8; i++)
      {
        loadColumns.Add("Pane" + i.ToString());
      }

      for (int i = 1; i <= 8; i++)
      {
        loadColumns.Add("PaneThickness" + i.ToString());
      }

      for (int i = 1; i <= 7; i++)
      {
        loadColumns.Add("GapWidth" + i.ToString());
      }

      for (int i = 1; i <= 7; i++)
      {
        loadColumns.Add("GapFill" + i.ToString());
      }

      for (int i = 1; i <= 7; i++)
      {
        loadColumns.Add("GapFillPct" + i.ToString());
      }

      for (int i = 1; i <= 16; i++)
      {
        loadColumns.Add("EmissivitySurface" + i.ToString());
      }

      loadColumns.Add("TintCode");
      loadColumns.Add("SpacerCode");
      loadColumns.Add("GridCode");
      loadColumns.Add("GridSize");
      loadColumns.Add("FrameEmissivity");
      loadColumns.Add("FrameAbsorptance");
      loadColumns.Add("FrameCode");
      loadColumns.Add("SashCode");
      loadColumns.Add("DoorDescription");
      loadColumns.Add("DoorCoreFill");
      loadColumns.Add("DoorSubstructure");
      loadColumns.Add("DoorSkinMaterial");
      loadColumns.Add("DoorPanelMaterial");

      for (int i = 1; i <= 12; i++)
      {
        loadColumns.Add("ExtraCode" + i.ToString());
      }

      loadColumns.Add("ExtraFields");

      return loadColumns;
    }

    /// <summary>
    /// Maps each load column to its save column in the same order, except CPDNumber, which becomes
    /// five CPD columns. The 87 load names give 91 save names. Changing one list means checking the
    /// other.
    /// </summary>
    public static List<string> GetNFRCStagingSaveColumnsFromLoadColumns(List<string> loadColumns)
    {
      List<string> saveColumns = new List<string>();

      foreach (string loadColumn in loadColumns)
      {
        if (loadColumn == "CPDNumber")
        {
          saveColumns.Add("CPDManufacturerIdentifierID");
          saveColumns.Add("CPDIACodeID");
          saveColumns.Add("CPDProductLineNumber");
          saveColumns.Add("CPDProductNumber");
          saveColumns.Add("CPDProductIndex");
        }
        else
        {
          string saveColumn = loadColumn;

          switch (saveColumn)
          {
            case "UFactor":
            case "SHGC":
            case "VT":
            case "CR":
            case "ExtraFields":
              // Renamed before the suffix checks, so they test the Output names. OutputCR and
              // OutputExtraFields match neither check and keep no suffix.
              saveColumn = "Output" + saveColumn;
              break;

            default:
              break;
          }

          if (saveColumn.StartsWith("PaneThickness") ||
              saveColumn.StartsWith("GapWidth") || 
              saveColumn.StartsWith("EmissivitySurface") ||
              saveColumn == "GridSize" ||
              saveColumn == "FrameEmissivity" ||
              saveColumn == "FrameAbsorptance" ||
              saveColumn == "OutputUFactor" ||
              saveColumn == "OutputSHGC" ||
              saveColumn == "OutputVT")
          {
            // E.g. "PaneThickness2" becomes "PaneThickness2Dec" and "UFactor" ends as
            // "OutputUFactorDec".
            saveColumn += "Dec";
          }
          else if (saveColumn.StartsWith("GapFill") ||
                   saveColumn.StartsWith("Door") ||
                   (saveColumn.EndsWith("Code") && saveColumn != "ManufacturerProductCode") ||
                   saveColumn.StartsWith("ExtraCode"))
          {
            // E.g. "GapFillPct3" becomes "GapFillPct3ID" and "TintCode" becomes "TintCodeID".
            // "ExtraCode5" needs its own StartsWith test because it does not end with "Code".
            // ManufacturerProductCodeRemainder, Pane and GRPID names pass through unchanged.
            saveColumn += "ID";
          }

          saveColumns.Add(saveColumn);
        }
      }

      return saveColumns;
    }

    /// <summary>
    /// Chooses one of four writers from the two flags. It adds one to that writer's configuration
    /// count and the number of lines to its record count. It writes the lines with no trailing
    /// newline, putting a blank line before every configuration after the first in the same writer.
    /// </summary>
    public static void SaveAmbiguousConfigurationToTempFile(bool ThisConfigurationHasOutputDifferences, bool ThisConfigurationHasMPCDifferences, StreamWriter DifferentOutputDifferentMPC, StreamWriter SameOutputDifferentMPC, StreamWriter DifferentOutputSameMPC, StreamWriter SameOutputSameMPC, ref int AnyDifferentOutputDifferentMPCConfigurationCount, ref int AnyDifferentOutputDifferentMPCRecordCount, ref int AnySameOutputDifferentMPCConfigurationCount, ref int AnySameOutputDifferentMPCRecordCount, ref int AnyDifferentOutputSameMPCConfigurationCount, ref int AnyDifferentOutputSameMPCRecordCount, ref int AnySameOutputSameMPCConfigurationCount, ref int AnySameOutputSameMPCRecordCount, List<string> Lines)
    {
      int linesCount = Lines.Count;

      StreamWriter fileStream;
      bool requiresSeparation;

      if (ThisConfigurationHasMPCDifferences)
      {
        if (ThisConfigurationHasOutputDifferences)
        {
          fileStream = DifferentOutputDifferentMPC;
          // Read before the increment, so the first configuration in a writer gets no leading
          // separation.
          requiresSeparation = AnyDifferentOutputDifferentMPCConfigurationCount > 0;
          AnyDifferentOutputDifferentMPCConfigurationCount++;
          AnyDifferentOutputDifferentMPCRecordCount += linesCount;
        }
        else
        {
          fileStream = SameOutputDifferentMPC;
          requiresSeparation = AnySameOutputDifferentMPCConfigurationCount > 0;
          AnySameOutputDifferentMPCConfigurationCount++;
          AnySameOutputDifferentMPCRecordCount += linesCount;
        }
      }
      else
      {
        if (ThisConfigurationHasOutputDifferences)
        {
          fileStream = DifferentOutputSameMPC;
          requiresSeparation = AnyDifferentOutputSameMPCConfigurationCount > 0;
          AnyDifferentOutputSameMPCConfigurationCount++;
          AnyDifferentOutputSameMPCRecordCount += linesCount;
        }
        else
        {
          fileStream = SameOutputSameMPC;
          requiresSeparation = AnySameOutputSameMPCConfigurationCount > 0;
          AnySameOutputSameMPCConfigurationCount++;
          AnySameOutputSameMPCRecordCount += linesCount;
        }
      }

      // E.g. Lines "a","b" as a writer's second configuration writes newline, newline, "a",
      // newline, "b". An empty list writes nothing but still raises the counts.
      for (int index = 0; index < Lines.Count; index++)
      {
        if (index > 0)
        {
          fileStream.WriteLine();
        }
        else if (requiresSeparation)
        {
          fileStream.WriteLine();
          fileStream.WriteLine();
        }

        fileStream.Write(Lines[index]);
      }
    }

    public static string GetNFRCRatingsStagingBaseName(string NFRCRatingsStagingColumnName)
    {
      string baseName;

      // GapFillPct must be tested before GapFill, because "GapFillPct2" also starts with
      // "GapFill". Other names, such as "ExtraCode5", are returned unchanged.
      if (NFRCRatingsStagingColumnName.StartsWith("GapFillPct"))
      {
        baseName = "GapFillPct";
      }
      else if (NFRCRatingsStagingColumnName.StartsWith("GapFill"))
      {
        baseName = "GapFill";
      }
      else
      {
        baseName = NFRCRatingsStagingColumnName;
      }

      return baseName;
    }

    /// <summary>
    /// Two nulls count as equal and one null as unequal; otherwise lengths must match and then
    /// every byte, stopping at the first difference.
    /// </summary>
    public static bool ByteArraysAreEqual(byte[] A, byte[] B)
    {
      if (A == null)
      {
        return B == null;
      }
      if (B == null)
      {
        return false;
      }
      if (A.Length != B.Length)
      {
        return false;
      }

      for (int i = 0; i < A.Length; i++)
      {
        if (A[i] != B[i])
        {
          return false;
        }
      }

      return true;
    }

    private static UniqueValuesMapSet LoadUniqueValues(Dictionary<string, UniqueValuesMapSet> UniqueValuesMaps, string BaseName, SqlConnection Connection)
    {
      // The set is stored under its key before the query runs, so an exception while reading
      // leaves a partly filled set in the dictionary.
      UniqueValuesMapSet mapSet = new UniqueValuesMapSet();
      UniqueValuesMaps[BaseName] = mapSet;

      // The table name is "NFRCRatingsUnique" plus the base name and the value column is the base
      // name itself, so each base name must match both.
      using (SqlCommand getDataCommand = new SqlCommand("SELECT ID," + BaseName + " FROM NFRCRatingsUnique" + BaseName, Connection))
      {
        using (SqlDataReader dataReader = getDataCommand.ExecuteReader())
        {
          while (dataReader.Read())
          {
            int id = Convert.ToInt32(dataReader[0]);
            // Values are uppercased; a database null becomes an empty string.
            string value = dataReader[1].ToString().ToUpper();

            // Rows whose values differ only in case share one Map key, so the last ID read wins
            // there, while ReverseMap keeps every ID.
            mapSet.Map[value] = id;
            mapSet.ReverseMap[id] = value;
          }
        }
      }

      return mapSet;
    }
  }
}
