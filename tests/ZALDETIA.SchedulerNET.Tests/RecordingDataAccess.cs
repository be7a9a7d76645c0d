using System;
using System.Collections.Generic;
using System.IO;
using TormeVex.Security;
using System.Data;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Stands in for the scheduler database: keeps what the code writes and returns the rows a test gives.</summary>
    public class RecordingDataAccess : BaseDataAccess
    {
        public List<string> Writes = new List<string>();
        public List<int> SequenceIDs = new List<int>();
        public DataTable SawParts;
        public List<PartOptimization> Optimizations = new List<PartOptimization>();
        public Dictionary<int, string> CutLengths = new Dictionary<int, string>();

        /// <summary>A data access initialized with a configuration read from an encrypted file holding the given settings.</summary>
        public static RecordingDataAccess Configured(string settings)
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config " + settings + " /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                RecordingDataAccess data = new RecordingDataAccess();
                data.Initialize("", "", "", Guid.Empty, new SchedulerConfiguration(folder, ""), null, "");
                return data;
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        public override void UpdateAssemblyViewItemPMS(List<AssemblySequence> Sequences, string Bin, string Cart)
        {
            foreach (AssemblySequence sequence in Sequences)
                Writes.Add(sequence.AssemblySequenceID + ":" + Cart + "/" + Bin);
        }

        public override List<int> GetAssemblySeqIDsForMachineAndBatch(int BatchID, int MachineID, List<string> ViewData, ViewTypes ViewType)
        {
            return SequenceIDs;
        }

        public override DataTable GetPartsForAssemblySequenceAndMachineForSturtzSawIntegration(string AssemblySequenceIDs, int MachineID)
        {
            Writes.Add(AssemblySequenceIDs);
            return SawParts;
        }

        public override List<PartOptimization> GetAllPartOptimization()
        {
            return Optimizations;
        }

        public override List<Instruction> GetAllPartInstructions(int PartID)
        {
            return new List<Instruction> { new Instruction { Name = "CutLength", Value = CutLengths[PartID] } };
        }
    }
}
