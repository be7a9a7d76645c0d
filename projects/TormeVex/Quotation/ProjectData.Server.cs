using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ProjectData
    {
        public List<TormeVex.Quotation.ProjectAnswer> Answers { get; set; } = new List<TormeVex.Quotation.ProjectAnswer>();

        public DateTime LastServerUpdate { get; set; }
        public byte PriceOnTable { get; set; }
        public bool GainedEntry { get; set; }
        public DateTime GainedEntryDate { get; set; }

        /// <summary>
        /// The hash the server stores with the project (Projects.HashCode) and compares on the next
        /// save, to write the answers again only when they changed: of the name and the answers, the
        /// same from run to run.
        /// </summary>
        public override int GetHashCode()
        {
            string text = ProjectName + "\n" + string.Join("\n", Answers.OrderBy(a => a.QuestionID).Select(a => a.QuestionID.ToString(CultureInfo.InvariantCulture) + "=" + a.Answer));
            using (MD5 md5 = MD5.Create())
                return BitConverter.ToInt32(md5.ComputeHash(Encoding.UTF8.GetBytes(text)), 0);
        }
    }
}
