/*
 * Operation result that also returns a table name and a DataTable of data.
 */
using System.Data;

namespace WeltaRiaEditor
{
    public class ProcessCSVFileOperationResult : AOperationResult
    {
        public string TableName { get; set; }
        public DataTable Data { get; set; }
    }
}
