/*
 * Accumulates CSV text in memory, one quoted field per AddField call, with a lone "\n" field
 * ending the row; Save writes the whole buffer to a file.
 */
using System.IO;
using System.Text;

namespace GarvaFen
{
    public class CsvWriter
    {
        private StringBuilder stringBuilder;
        public CsvWriter()
        {
            stringBuilder = new StringBuilder();
        }

        /// <summary>
        /// Every value is wrapped in double quotes with inner quotes doubled (a"b becomes "a""b"),
        /// null or empty becomes "", and each field is followed by a comma, so each row ends with a
        /// comma before its newline.
        /// </summary>
        public void AddField(string field)
        {
            if (!string.IsNullOrEmpty(field))
            {
                if (field == "\n")
                {
                    stringBuilder.Append("\n");
                    return;
                }
                if (field.Contains("\""))
                {
                    field = field.Replace("\"", "\"\"");
                    stringBuilder.Append("\"" + field + "\"");
                    stringBuilder.Append(",");
                    return;
                }
                stringBuilder.Append("\"" + field + "\"");
                stringBuilder.Append(",");
                return;
            }
            stringBuilder.Append("\"\"");
            stringBuilder.Append(",");
            return;
        }

        /// <summary>
        /// File.CreateText creates or overwrites the file; the buffer is left intact, so Save can
        /// be called again.
        /// </summary>
        public void Save(string fileName,string outputPath)
        {
            using (TextWriter writer = File.CreateText(Path.Combine(outputPath, fileName)))
            {
                writer.Write(stringBuilder.ToString());
            }
        }
    }
}
