/*
 * Drives the Sturtz saw exports through three paths. The plain export writes a text file from the
 * batch's part rows, the optimizing helper packs parts into bars as XML, and the optimized
 * job-name export writes one file per fixture group. RecordingDataAccess holds the rows and
 * lengths each export asks for and records what each writes. Output goes to temporary paths that
 * each test deletes in finally.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Xml;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class SturtzSawTests
    {
        [Fact]
        public void TheBatchIsWrittenAsOneBarHeaderAndPieceLinePerCut()
        {
            DataTable parts = new DataTable();
            foreach (string column in new[] { "AssemblySequenceID", "QuoteNumber", "Bin", "Profile", "Color", "Comment", "BarCount" })
                parts.Columns.Add(column);
            // CutLength and Offset are typed object so that Offset can be DBNull in one row and a
            // string in the other.
            parts.Columns.Add("CutLength", typeof(object));
            parts.Columns.Add("Offset", typeof(object));
            parts.Rows.Add("5", "Q100", "7", "PR1", "WH", "c1", "1", "254", DBNull.Value);
            parts.Rows.Add("6", "Q101", "8", "PR1", "WH", "c2", "1", "508", "25.4");
            RecordingDataAccess data = new RecordingDataAccess { SawParts = parts };
            // The export writes these IDs back as one quoted, comma-separated list, checked below
            // as '5','6'.
            data.SequenceIDs.AddRange(new[] { 5, 6 });

            XmlDocument config = new XmlDocument();
            // ConvertToImperial divides lengths by 2.54 on output. The first row's 254 is written
            // as 100, and the second row's 508 with its 25.4 offset, 533.4 in all, as 210.
            config.LoadXml("<SturtzSaw><config ConvertToImperial=\"true\" /></SturtzSaw>");
            string file = Path.Combine(Path.GetTempPath(), "sturtz-" + Guid.NewGuid().ToString("N") + ".txt");
            SturtzSaw saw = new SturtzSaw();
            saw.DataAccess = data;
            saw.ConfigXML = config.DocumentElement;
            saw.OutputFilePath1 = file;
            try
            {
                Assert.True(saw.CreateOutputFile(new CreateOutputFileParameters { BatchID = 3, MachineID = 2, ViewData = new List<string>() }));

                Assert.Equal("'5','6'", data.Writes[0]);
                string[] lines = File.ReadAllText(file).Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
                Assert.Equal(4, lines.Length);
                Assert.StartsWith("KNEWBAR", lines[0]);
                Assert.StartsWith("KQ100      PPR1  TWHN   7A  1Cc1        L  100F0", lines[1]);
                Assert.StartsWith("KQ101      PPR1  TWHN   8A  1Cc2        L  210F0", lines[3]);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void WithoutAnOutputPathNothingIsAskedOrWritten()
        {
            RecordingDataAccess data = new RecordingDataAccess();
            SturtzSaw saw = new SturtzSaw();
            saw.DataAccess = data;

            // With OutputFilePath1 unset, CreateOutputFile returns false, and nothing is recorded
            // as written.
            Assert.False(saw.CreateOutputFile(new CreateOutputFileParameters { BatchID = 3, MachineID = 2, ViewData = new List<string>() }));
            Assert.Empty(data.Writes);
        }

        [Fact]
        public void OptimizedCutListPutsTheLongestPartsFirstAndFillsBarsBeforeOpeningAnother()
        {
            RecordingDataAccess data = new RecordingDataAccess();
            // The optimization is keyed by part number P1 with a bar 100 long. The parts' codes
            // are "p1 ", lower case with a trailing space, and the test expects them matched to it
            // anyway.
            data.Optimizations.Add(new PartOptimization { PartNumber = "P1", FixtureGroup = "F1", Length = 100 });
            List<Part> parts = new List<Part>();
            string[] lengths = { "60", "40", "30" };
            for (int i = 0; i < lengths.Length; i++)
            {
                parts.Add(new Part { PartID = i + 1, Code = "p1 ", WorkOrderNumber = "WO" + i });
                // Part IDs 1 to 3 get cut lengths 60, 40 and 30, held as strings.
                data.CutLengths[i + 1] = lengths[i];
            }

            XmlDocument xml = new XmlDocument();
            xml.LoadXml(MachineIntegrationHelper.GetOptimizedXML(data, parts, null));

            Assert.Equal("F1", xml.SelectSingleNode("/FixtureGroups/FixtureGroup/Name").InnerText);
            XmlNodeList bars = xml.SelectNodes("//MaterialCut");
            // Longest first, 60 and 40 fill the first bar of 100 exactly, so 30 opens a second
            // bar.
            Assert.Equal(2, bars.Count);
            Assert.Equal(2, bars[0].SelectNodes("CutParts/*").Count);
            Assert.Equal(1, bars[1].SelectNodes("CutParts/*").Count);
        }

        [Fact]
        public void AnOptimizedFileWithoutAnExtensionIsWrittenPerFixtureGroupWithPartsInTheBarsUnit()
        {
            RecordingDataAccess data = new RecordingDataAccess();
            data.Optimizations.Add(new PartOptimization { PartNumber = "P1", FixtureGroup = "F1", Length = 254 });
            data.BatchParts.Add(new Part { PartID = 1, Code = "P1", JobName = "AB-1", LIMNumber = "100" });
            data.CutLengths[1] = "127";
            XmlDocument config = new XmlDocument();
            // ConvertToMetric multiplies by 25.4 and rounds. The 254 bar becomes 6452 (from
            // 6451.6) and the 127 part becomes 3226 (from 3225.8).
            config.LoadXml("<SturtzSawOptimized><config ConvertToMetric=\"true\" /></SturtzSawOptimized>");
            string file = Path.Combine(Path.GetTempPath(), "sturtz-" + Guid.NewGuid().ToString("N"));
            // The scheduler's settings, beside the program, as the scheduler ships them.
            string settings = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scheduler.config.enc");
            // The settings file is written before the export runs and deleted in finally, so it
            // does not stay in the program's folder.
            new TormeVex.Security.Encryption().Encrypt("<scheduler><config /></scheduler>", settings);
            SturtzSawOptimizedJobName saw = new SturtzSawOptimizedJobName { DataAccess = data, ConfigXML = config.DocumentElement, OutputFilePath1 = file };
            try
            {
                Assert.True(saw.CreateOutputFile(new CreateOutputFileParameters { BatchID = 3, MachineID = 2, ViewData = new List<string>() }));

                // The output path has no extension, so fixture group F1's file is named by
                // appending _F1 to it.
                string[] lines = File.ReadAllLines(file + "_F1");
                // The first line is the bar and the second the part, both in the converted unit.
                Assert.EndsWith("L 6452F0", lines[0]);
                Assert.EndsWith("L 3226F0", lines[1]);
            }
            finally
            {
                File.Delete(file + "_F1");
                File.Delete(settings);
            }
        }
    }
}
