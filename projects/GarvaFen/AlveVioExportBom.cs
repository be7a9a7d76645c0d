/*
 * Builds a bill-of-materials cost breakdown for a quote and turns it into CSV rows.
 * GenerateQuoteBomCost walks each line item master that has a window configurator. It runs the
 * configurator to get BOM output and parses it into per-window multilevel BOMs. Each window is
 * matched to its line item, and the line's prices and version data are copied in. Its common and
 * window-specific assemblies are then flattened into costed part lists. GenerateCSVDataToExport
 * takes that result and writes a header plus one row per part, so the cost step must run first.
 */
using ZALDETIA.CallOldParadigm;
using TormeVex;
using TormeVex.Quotation;
using System.Collections;
using GarbeLia;
using System.Collections.Generic;
using PrineDex;
using ZALDETIA.ApplicationObject;

namespace GarvaFen
{
    public class AlveVioExportBom
    {
        /// <summary>
        /// Looks up the configurator version record for the master's configurator version, then
        /// runs a local (RemoteMode false) CallConfigurator with UseLatestPK off to produce the BOM
        /// string. When appObject is null it returns an empty string without building a
        /// configurator.
        /// </summary>
        private string GenerateBOMXML(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
        {
            ConfiguratorStruct configurator = new ConfiguratorStruct();

            if (appObject != null)
            {
                configurator = appObject.LocalDataAccess.GetVersionInfo(lineItemMaster.ConfiguratorVersion);
            }
            else
            {
                return "";
            }

            bool userLatestPK = false;
            CallConfigurator callConfigurator =
                new CallConfigurator(configurator, appObject, quote, (Hashtable)null);
            {
                callConfigurator.UseLatestPK = userLatestPK;
                callConfigurator.RemoteMode = false;
            }
            string llBom = callConfigurator.GenerateBOM(lineItemMaster);

            return llBom;
        }
        /// <summary>
        /// Produces one LineBom per window whose line item is found, each holding the flattened
        /// assemblies and costed parts for that window.
        /// </summary>
        public QuoteBomCost GenerateQuoteBomCost(clsApplicationObject appObject, clsQuotation quote)
        {
            QuoteBomCost quoteBomCost = new QuoteBomCost();
            // One data access instance is shared by every lookup in this call, including the
            // recursive assembly and part helpers.
            CustomRemoteDataAccess customRemoteDataAccess = new CustomRemoteDataAccess();
            quoteBomCost.QuoteNumber = quote.QuoteNumber;
            List<LineBom> lineBomList = new List<LineBom>();
            foreach (clsLineItemMaster itemMaster in quote.LineItemMasters)
            {

                // Masters with no window configurator add nothing to the result.
                if (itemMaster.ConfiguratorTypeCount(ConfiguratorTypes.Window) > 0)

                {
                    var bom = MultilevelBom.GetMultilevelBillOfMaterialsForLine(GenerateBOMXML(appObject ,quote ,itemMaster));
                    foreach (MultilevelBomWrapper window in bom)
                    {
                        // The wrapper carries the line item ID as a string; the Guid constructor
                        // throws on text that is not a valid GUID, and a window with no matching
                        // item is skipped.
                        clsLineItem lineItem = itemMaster.GetLineItem(new System.Guid(window.LineItemID));
                        if (lineItem != null)
                        {
                            // Called once per matched window, each time keyed by the master's ID
                            // rather than the line item's.
                            LineBom lineBom = customRemoteDataAccess.GetBomPkVersionData(appObject.AppConfig.SQLServerConnectionString, itemMaster.LineItemMasterID);
                            lineBom.CustomerPrice = lineItem.CustomerPrice;
                            lineBom.DealerPrice = lineItem.DealerPrice;
                            lineBom.LineDescription = lineItem.Description;
                            // For master number 3 and line item number 2 this gives "3-2".
                            lineBom.LineNumber = itemMaster.Number.ToString() + "-" +
                                              lineItem.Number.ToString();
                            lineBom.ListPrice = lineItem.ListPrice;
                            // The LineBom is added before its assemblies are built; the list
                            // assigned below still reaches it through the same reference.
                            lineBomList.Add(lineBom);

                            // Common assemblies are collected before the window's own assemblies,
                            // and this order carries through to the CSV rows.
                            List<AssebmlyBom> assebmlyBomList = new List<AssebmlyBom>();
                            foreach (MultilevelBom assemblies in window.CommonAssemblies)
                            {
                                assebmlyBomList.AddRange(GetAssebmlyBomList(appObject, customRemoteDataAccess, assemblies));
                            }

                            foreach (MultilevelBomList bomList in window.WindowAssemblies)
                            {
                                foreach (MultilevelBom assemblies in bomList)
                                {
                                    assebmlyBomList.AddRange(GetAssebmlyBomList(appObject, customRemoteDataAccess, assemblies));
                                }
                            }
                            lineBom.AssebmlyBomList = assebmlyBomList;
                        }
                    }
                }
            }
            quoteBomCost.LineBomList = lineBomList;
            return quoteBomCost;
        }
        /// <summary>
        /// Flattens an assembly tree depth-first: the assembly itself with its direct parts comes
        /// first, then each child assembly recursively. For A containing B, which contains C, the
        /// result is [A, B, C], and each entry keeps only its own parts.
        /// </summary>
        private List<AssebmlyBom> GetAssebmlyBomList(clsApplicationObject clsApplicationObject, CustomRemoteDataAccess oGarbeLia, MultilevelBom multilevelBom)
        {
            List<AssebmlyBom> assebmlyBoms = new List<AssebmlyBom>();
            List<PartBom> partBomList = new List<PartBom>();
            AssebmlyBom assebmlyBom = new AssebmlyBom();
            assebmlyBom.Assembly = multilevelBom.Name;
            foreach (MultilevelBomPart part in multilevelBom.Parts)
            {
                PartBom partBom = GetPartBom(clsApplicationObject, oGarbeLia, part);
                partBomList.Add(partBom);
            }
            assebmlyBom.PartBomList = partBomList;
            assebmlyBoms.Add(assebmlyBom);

            foreach (MultilevelBom assemblies in multilevelBom)
            {
                assebmlyBoms.AddRange(GetAssebmlyBomList(clsApplicationObject, oGarbeLia, assemblies));
            }
            return assebmlyBoms;
        }

        /// <summary>
        /// Starts from the item master record found by part code, then sets quantity from
        /// part.Value as a float; with item cost 2.5 and value 4, ExtendedCost is 10.
        /// </summary>
        private PartBom GetPartBom(clsApplicationObject clsApplicationObject, CustomRemoteDataAccess oGarbeLia, MultilevelBomPart part)
        {
            PartBom partBom = oGarbeLia.GetItemMasterInfoByCode(clsApplicationObject.AppConfig.SQLServerConnectionString, part.ID);
            partBom.ExtendedCost = partBom.ItemCost * (float)part.Value;
            partBom.ItemQuantity = (float)part.Value;
            partBom.PartName = part.ID;

            return partBom;
        }


        /// <summary>
        /// Line and assembly values repeat on every part row; a line with no assemblies, or an
        /// assembly with no parts, produces no rows.
        /// </summary>
        public CsvWriter GenerateCSVDataToExport(QuoteBomCost quoteBomCost)
        {
            CsvWriter csvWriter = new CsvWriter();
            csvWriter.AddField("Quote Number");
            csvWriter.AddField("Line Number");
            csvWriter.AddField("Line Description");
            csvWriter.AddField("Assembly");
            csvWriter.AddField("Part Name");
            csvWriter.AddField("Item Description");
            csvWriter.AddField("Item Number");
            csvWriter.AddField("Item Quantity");
            csvWriter.AddField("Item Cost");
            csvWriter.AddField("Unit of Measure");
            csvWriter.AddField("Extended Cost");
            csvWriter.AddField("Total Assembly Cost");
            csvWriter.AddField("Total Line Cost");
            csvWriter.AddField("List Price");
            csvWriter.AddField("Dealer Price");
            csvWriter.AddField("Customer Price");
            csvWriter.AddField("PK version");
            csvWriter.AddField("BOM PK version");
            // A lone "\n" field is the writer's row break, not data.
            csvWriter.AddField("\n");
            foreach (LineBom lineBom in quoteBomCost.LineBomList)
            {
                foreach (AssebmlyBom assebmlyBom in lineBom.AssebmlyBomList)
                {
                    foreach (PartBom partBom in assebmlyBom.PartBomList)
                    {
                        csvWriter.AddField(quoteBomCost.QuoteNumber);
                        csvWriter.AddField(lineBom.LineNumber.ToString());
                        csvWriter.AddField(lineBom.LineDescription);
                        csvWriter.AddField(assebmlyBom.Assembly);
                        csvWriter.AddField(partBom.PartName);
                        csvWriter.AddField(partBom.ItemDescription);
                        csvWriter.AddField(partBom.ItemNumber);
                        csvWriter.AddField(partBom.ItemQuantity.ToString());
                        csvWriter.AddField(partBom.ItemCost.ToString());
                        csvWriter.AddField(partBom.UoM);
                        csvWriter.AddField(partBom.ExtendedCost.ToString());
                        csvWriter.AddField(assebmlyBom.TotalAssebmlyCost.ToString());
                        csvWriter.AddField(lineBom.TotalLineCost.ToString());
                        csvWriter.AddField(lineBom.ListPrice.ToString());
                        csvWriter.AddField(lineBom.DealerPrice.ToString());
                        csvWriter.AddField(lineBom.CustomerPrice.ToString());
                        csvWriter.AddField(lineBom.PKVersion);
                        csvWriter.AddField(lineBom.BomPKVersion);
                        csvWriter.AddField("\n");
                    }
                }
            }
            return csvWriter;
        }

    }
}
