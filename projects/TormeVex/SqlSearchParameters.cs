/*
 * The pieces of a search query: WHERE clauses, the joins it needs as flags, its parameters, an
 * ORDER BY clause, a result cap and option flags.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SqlSearchParameters
    {
        /// <summary>
        /// Both lists start empty rather than null, so callers can add to them at once.
        /// </summary>
        public List<string> WhereClauses { get; set; } = new List<string>();
        /// <summary>
        /// Defaults to SqlJoins.None, which is no joins.
        /// </summary>
        public SqlJoins RequiredJoins { get; set; }

        public Guid UserID { get; set; }
        public List<TormeVex.SqlParameterInfo> SqlParameters { get; set; } = new List<TormeVex.SqlParameterInfo>();
        public string OrderByClause { get; set; }

        public int MaxNumberOfResults { get; set; }
        public bool SearchArchive { get; set; }
        public bool ShowAggregateQuoteStatuses { get; set; }
        public bool ShowWorkflowQuotesAsOrdered { get; set; }
        public bool SearchWithinViewableRights { get; set; }
        public bool ImportAllQuotes { get; set; }
        public bool AllowParallelism { get; set; }

    }
}
