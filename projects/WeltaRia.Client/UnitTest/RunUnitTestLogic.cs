using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia
{
    /// <summary>
    /// Runs a unit-test template's configurations through the PK test version's configurator (written
    /// from RunUnitTestTemplate's calls): each window set is configured at its number wide with unit-test dimensions,
    /// each quick code from its code; the template's BOM and lead time checks follow. Each case's
    /// status is reported as it ends, and the report's parameters are the cases as XML.
    /// </summary>
    public class RunUnitTestLogic
    {
        private readonly UnitTestOptions m_oOptions;
        private readonly clsApplicationObject m_oAppObject;
        private readonly PKToolsConfig m_oToolsConfig;

        public event RunUnitTestCaseStatusMessageHandler StatusMessage;

        public RunUnitTestLogic(UnitTestOptions options, clsApplicationObject appObject, PKToolsConfig toolsConfig)
        {
            m_oOptions = options;
            m_oAppObject = appObject;
            m_oToolsConfig = toolsConfig;
        }

        /// <summary>One case, not run yet, for each configuration of the template's WindowSets.</summary>
        public List<DataRowInfo> GetUnitTestDataRows()
        {
            return m_oOptions.WindowSets.Select(ws => new DataRowInfo
            {
                TestCaseName = ws.Name,
                IsQuickCode = ws.IsQuickCode,
                QuickCode = ws.QuickCodeID,
                WindowSetID = ws.WSID,
                NumberWide = ws.NumberWide,
                UnitXML = ws.UnitXML,
            }).ToList();
        }

        /// <summary>
        /// Runs the cases in order through one configurator, made for the parent form when one is given;
        /// a worker's cancellation stops before the next case. A case that throws fails with the error.
        /// </summary>
        public void ProcessAllConfigurations(Form parentForm, BackgroundWorker worker, List<DataRowInfo> rows, bool releaseConfigurator)
        {
            IConfigurator configurator = UnitTestHelperRoutines.CreateConfigurator(
                m_oOptions.Remote ? ConfiguratorDataAccessModes.WebServices : ConfiguratorDataAccessModes.LocalClosedBraberen,
                m_oToolsConfig, m_oAppObject, UnitTestHelperRoutines.GetTestVersionStruct(), m_oOptions.BrandID, m_oOptions.UserClientQuote,
                false, parentForm, m_oOptions.CompiledPKDLLType, null, m_oOptions.PKCache, false, true, true, false, DateTime.Today, DateTime.Today,
                PKDataMethods.OLE, null, false, null, m_oOptions.UseRaptorDB, m_oOptions.ConfiguratorContext);
            try
            {
                for (int i = 0; i < rows.Count; i++)
                {
                    if (worker != null && worker.CancellationPending)
                        break;
                    DataRowInfo row = rows[i];
                    try
                    {
                        string message;
                        row.Status = RunConfiguration(configurator, row, out message) ? RuleRunStatuses.Passed : RuleRunStatuses.Failed;
                        row.Message = message;
                    }
                    catch (Exception ex)
                    {
                        row.Status = RuleRunStatuses.Failed;
                        row.Message = ex.Message;
                    }
                    if (worker != null)
                        worker.ReportProgress((i + 1) * 100 / rows.Count, row);
                    StatusMessage?.Invoke(this, new RunUnitTestCaseStatusMessageEventArgs(row));
                }
            }
            finally
            {
                if (releaseConfigurator)
                    configurator.Dispose();
            }
        }

        private bool RunConfiguration(IConfigurator configurator, DataRowInfo row, out string message)
        {
            string lineItemMaster;
            bool success;
            if (row.IsQuickCode)
            {
                ConfiguratorLineItemMasterParams parameters = new ConfiguratorLineItemMasterParams();
                // The new line the configurator fills, as ZALDETIA.CallOldParadigm and WeltaRia.PKTestHarness hand it one (WindowAndDoorConfigurator builds its group on it).
                parameters.LineItemMaster = new clsLineItemMaster();
                parameters.QuickCode = row.QuickCode;
                string serialized = parameters.GetSerialization();
                success = configurator.NewLineItemMasterFromQuickCode(ref serialized);
                parameters.LoadSerialization(serialized);
                lineItemMaster = parameters.LineItemMaster == null ? null : parameters.LineItemMaster.GetSerialization();
            }
            else
            {
                lineItemMaster = new clsLineItemMaster().GetSerialization();
                string unitXML = null;
                try
                {
                    success = ((WindowAndDoorConfigurator)configurator).NewLineItemMasterFromWSID(ref lineItemMaster, row.WindowSetID, row.NumberWide, ref unitXML, new SelectUnitTestDimensionsParameters());
                }
                finally
                {
                    if (unitXML != null)
                        row.UnitXML = unitXML;
                }
            }
            message = success ? string.Empty : configurator.ReturnCodeSupplement;
            if (success && m_oOptions.BomGeneration && !configurator.GenerateBOM(ref lineItemMaster))
            {
                success = false;
                message = "BOM generation failed. " + configurator.ReturnCodeSupplement;
            }
            if (success && m_oOptions.LeadtimeCalculations && string.IsNullOrEmpty(configurator.GetLeadTime(lineItemMaster)))
            {
                success = false;
                message = "No lead time was calculated.";
            }
            return success;
        }

        /// <summary>The cases for the report: all of them, or only those that did not pass.</summary>
        public static List<DataRowInfo> GetReportData(List<DataRowInfo> rows, bool includeSuccessfulTests)
        {
            return rows.Where(row => includeSuccessfulTests || row.Status != RuleRunStatuses.Passed).ToList();
        }

        /// <summary>The report's parameters: the template, its user, client and brand, and each case.</summary>
        public string GenerateReportXML(List<DataRowInfo> rows)
        {
            StringBuilder sb = new StringBuilder();
            using (XmlWriter xw = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
            {
                xw.WriteStartElement("UnitTestReport");
                xw.WriteAttributeString("TemplateName", m_oOptions.Name);
                xw.WriteAttributeString("UserName", m_oOptions.UserName ?? string.Empty);
                xw.WriteAttributeString("ClientName", m_oOptions.ClientName ?? string.Empty);
                xw.WriteAttributeString("BrandID", m_oOptions.BrandID.ToString());
                foreach (DataRowInfo row in rows)
                {
                    xw.WriteStartElement("TestCase");
                    xw.WriteAttributeString("Name", row.TestCaseName ?? string.Empty);
                    xw.WriteAttributeString("QuickCode", row.IsQuickCode ? row.QuickCode : string.Empty);
                    xw.WriteAttributeString("WindowSetID", row.IsQuickCode ? string.Empty : row.WindowSetID.ToString());
                    xw.WriteAttributeString("NumberWide", row.IsQuickCode ? string.Empty : row.NumberWide.ToString());
                    xw.WriteAttributeString("Status", row.Status.ToString());
                    xw.WriteAttributeString("Message", row.Message ?? string.Empty);
                    xw.WriteEndElement();
                }
                xw.WriteEndElement();
            }
            return sb.ToString();
        }
    }
}
