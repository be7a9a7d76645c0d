using System;
using System.Xml;
using Xunit;

namespace LorriTro.Tests
{
    public class LorriTroTests
    {
        static XmlElement Custom(string inner)
        {
            var doc = new XmlDocument();
            doc.LoadXml("<Custom>" + inner + "</Custom>");
            return doc.DocumentElement;
        }

        [Fact]
        public void CustomXml_IsReadIntoTheSettings()
        {
            var id = Guid.NewGuid();
            var config = new LorriTro(Custom(
                "<PartProductionLeadTime>12</PartProductionLeadTime>" +
                "<BrandsForLeadTime>A, B,,C</BrandsForLeadTime>" +
                "<CustomWebServiceMaxReceivedMessageSize>8589934592</CustomWebServiceMaxReceivedMessageSize>" +
                "<BuyoutsUserID>" + id + "</BuyoutsUserID>" +
                "<CreateNewPO>False</CreateNewPO>" +
                "<WorkflowAssociations><A><WorkflowID>4</WorkflowID><WorkflowType>2</WorkflowType></A></WorkflowAssociations>" +
                "<QuantityBasedReview><Q><Value>Glass</Value><Quantity>5</Quantity></Q></QuantityBasedReview>" +
                "<AdditionalWorkflowFilterFields><F><WorkflowFieldName>Rep</WorkflowFieldName><ThirdSortOrder>2</ThirdSortOrder></F></AdditionalWorkflowFilterFields>" +
                "<CALRILIN_WFQAdditionalNotes>notes</CALRILIN_WFQAdditionalNotes>" +
                "<CALRILIN_WFQShippingMethods><M>Truck</M><M>Air</M></CALRILIN_WFQShippingMethods>" +
                "<ParadigmMasterDatabaseName></ParadigmMasterDatabaseName>" +
                "<!-- ignored --><CADExportReportNames><ReportWithBorderName>Border</ReportWithBorderName><ReportWithoutBorderName>Plain</ReportWithoutBorderName></CADExportReportNames>"));

            Assert.Equal(12, config.PartProductionLeadTime);
            Assert.Equal(new[] { "A", " B", "", "C" }, config.BrandsForLeadTime);
            Assert.Equal(8589934592L, config.CustomWebServiceMaxReceivedMessageSize);
            Assert.Equal(671088640, config.CustomWebServiceMaxArrayLength);
            Assert.Equal(id, config.BuyoutsUserID);
            Assert.False(config.CreateNewPO);
            Assert.Equal(4, config.WorkflowAssociations[0].WorkflowID);
            Assert.Equal(2, config.WorkflowAssociations[0].WorkflowType);
            Assert.Equal("Glass", config.ReviewQuantityConditions[0].value);
            Assert.Equal(5, config.ReviewQuantityConditions[0].Quantity);
            Assert.Equal("Rep", config.WorkFlowFilterFields[0].WorkflowFieldName);
            Assert.Null(config.WorkFlowFilterFields[0].SecondSortOrder);
            Assert.Equal("NOTES", config.CALRILIN_WFQAdditionalNotes);
            Assert.Equal(new[] { "Truck", "Air" }, config.CALRILIN_WFQShippingMethods);
            Assert.Equal("", config.ParadigmMasterDatabaseName);
            Assert.Equal("Border", config.ReportWithBorderName);

            // The report names are shared: once both are set, later XML does not replace them.
            var later = new LorriTro(Custom("<CADExportReportNames><ReportWithBorderName>Other</ReportWithBorderName></CADExportReportNames>"));
            Assert.Equal("Border", later.ReportWithBorderName);
            Assert.Equal("Plain", later.ReportWithoutBorderName);
        }

        [Fact]
        public void UnreadableValues_KeepTheirDefaults()
        {
            var config = new LorriTro(Custom(
                "<PartProductionLeadTime>soon</PartProductionLeadTime>" +
                "<CustomWebServiceMaxArrayLength>8589934592</CustomWebServiceMaxArrayLength>" +
                "<CreateNewPO>no</CreateNewPO>" +
                "<BuyoutsUserID>nobody</BuyoutsUserID>" +
                "<WorkflowAssociations><A><WorkflowID>x</WorkflowID></A></WorkflowAssociations>"));

            Assert.Equal(0, config.PartProductionLeadTime);
            Assert.Equal(671088640, config.CustomWebServiceMaxArrayLength);
            Assert.True(config.CreateNewPO);
            Assert.Equal(Guid.Empty, config.BuyoutsUserID);
            Assert.Equal(0, Assert.Single(config.WorkflowAssociations).WorkflowID);

            var none = new LorriTro(null);
            Assert.Empty(none.WorkflowAssociations);
            Assert.Null(none.PartConnectionString);
        }
    }
}
