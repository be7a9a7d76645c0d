/*
 * Builds one SQL Server query that finds a client's discounts matching a set of search filters,
 * runs it, and turns each result row into a client-company discount object. Nine SELECT statements
 * share the same 22-column shape and each covers one kind of record: client-level discounts,
 * client-level date ranges, company-level discounts, company-level date ranges, and several kinds
 * of deleted assignments and date ranges. Each active filter appends its own AND fragment to the
 * statements it applies to, and where it needs a value it adds a named SqlParameter to a shared
 * list. The statements are then joined with UNION, depending on whether a company is selected and
 * whether deleted records are requested, and sorted. The combined query runs over one connection
 * and the reader maps every row on its own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TormeVex;
using PrineDex;

namespace GarbeLia
{
    public partial class CustomRemoteDataAccess
    {

        /// <summary>
        /// Returns one ClientCompanyDiscount per row of the combined query, or an empty list when
        /// nothing matches. Rows are never merged, so a discount with several date ranges comes
        /// back as several entries. Every builder and the parameter list must be complete before
        /// the command is built, because the SQL text and its parameters are fixed at that point.
        /// </summary>
        public static ClientCompanyDiscountList GetClientDiscountsForSearch(ClientDiscountSearchParam param,
            string brabeRenConnectionString)
        {
            // Covers discounts assigned directly to the client, with no date range and no company.
            // The date and company columns are NULL or constant placeholders so that this SELECT
            // lines up by position with the other eight, which UNION requires.
            var baseQuery = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName,D.Description, ADF.BackOffice, ADF.PriceMethod, D2C.ClientID, D2C.DiscountPercent, P.PresetDiscountID, P.PresetName AS PresetDiscountName, P.DiscountPercent AS PresetDiscountPercent,
	                NULL AS StartDate, NULL AS EndDate, NULL AS EffDatePercent, NULL AS EffDatePresetDiscountID, NULL AS EffDatePresetDiscountName, NULL AS EffDatePresetDiscountPercent, 
                    NULL AS ClientCompanyDiscountID, NULL AS CompanyID, NULL AS CompanyName, NULL AS IntegrationID2, 0 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID
                LEFT JOIN PresetDiscounts AS P ON P.PresetDiscountID = D2C.PresetDiscountID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE D2C.ClientID = @ClientId ");

            // The INNER JOIN to ClientDiscountEffectiveDates keeps only client discounts that have
            // at least one date range and returns one row per range. P is the preset on the
            // assignment itself and EP is the preset attached to the range.
            var withEffectiveDates = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, D2C.ClientID, D2C.DiscountPercent, P.PresetDiscountID, P.PresetName AS PresetDiscountName, P.DiscountPercent AS PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, EP.PresetDiscountID AS EffDatePresetDiscountID, EP.PresetName AS EffDatePresetDiscountName, EP.DiscountPercent AS EffDatePresetDiscountPercent, 
                    NULL AS ClientCompanyDiscountID, NULL AS CompanyID, NULL AS CompanyName, NULL AS IntegrationID2, 0 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID
                INNER JOIN ClientDiscountEffectiveDates AS ED ON ED.DiscountID = D2C.DiscountID AND ED.ClientID = D2C.ClientID
                LEFT JOIN PresetDiscounts AS P ON P.PresetDiscountID = D2C.PresetDiscountID
                LEFT JOIN PresetDiscounts AS EP ON EP.PresetDiscountID = ED.PresetDiscountID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE D2C.ClientID = @ClientId ");

            // Company-level assignments. Each CASE takes the live TwoStepCompany values when a
            // matching company row exists and otherwise falls back to the copies stored on the
            // assignment; that fallback also sets Deleted = 1. The string stops in the middle of
            // the FROM clause because the join type to TwoStepCompany is chosen next.
            var byCompany = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, D2C.ClientID, D2C.DiscountPercent, P.PresetDiscountID, P.PresetName AS PresetDiscountName, P.DiscountPercent AS PresetDiscountPercent,
                    NULL AS StartDate, NULL AS EndDate, NULL AS EffDatePercent, NULL AS EffDatePresetDiscountID, NULL AS EffDatePresetDiscountName, NULL AS EffDatePresetDiscountPercent, 
                    D2C.ClientCompanyDiscountID, 
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyID ELSE C.CompanyID END AS CompanyID,  
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyName ELSE C.CompanyName END AS CompanyName,
                    CASE WHEN C.CompanyID IS NULL THEN D2C.IntegrationID2 ELSE C.IntegrationID2 END AS IntegrationID2,
                    CASE WHEN C.CompanyID IS NULL THEN 1 ELSE 0 END AS Deleted,
                    NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID 
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID 
                ");

            // A LEFT JOIN keeps assignments whose company row no longer exists, and those rows
            // come out with Deleted = 1. An INNER JOIN drops them, so in that case this statement
            // only yields Deleted = 0.
            if (param.IncludeDeletedRecords)
                byCompany.Append(@"LEFT JOIN ");
            else
                byCompany.Append(@"INNER JOIN ");

            // WHERE has to be the last clause written here, because every later filter is appended
            // as a bare "AND ..." fragment.
            byCompany.Append(@" TwoStepCompany AS C ON C.CompanyID = D2C.CompanyID AND C.ClientID = D2C.ClientID
                LEFT JOIN PresetDiscounts AS P ON P.PresetDiscountID = D2C.PresetDiscountID
                WHERE D2C.ClientID = @ClientId ");

            // Same shape as the company query, but the INNER JOIN to CNR.DiscountEffectiveDate on
            // ClientCompanyDiscountID returns one row per date range of a company-level
            // assignment.
            var byCompanyAndDate = new StringBuilder(@"
                SELECT 
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, D2C.ClientID, D2C.DiscountPercent, P.PresetDiscountID, P.PresetName AS PresetDiscountName, P.DiscountPercent AS PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, EP.PresetDiscountID AS EffDatePresetDiscountID, EP.PresetName AS EffDatePresetDiscountName, EP.DiscountPercent AS EffDatePresetDiscountPercent, 
                    D2C.ClientCompanyDiscountID, 
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyID ELSE C.CompanyID END AS CompanyID,  
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyName ELSE C.CompanyName END AS CompanyName,
                    CASE WHEN C.CompanyID IS NULL THEN D2C.IntegrationID2 ELSE C.IntegrationID2 END AS IntegrationID2,
                    CASE WHEN C.CompanyID IS NULL THEN 1 ELSE 0 END AS Deleted, 
                    NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID 
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                ");

            // Same join choice as for the company query: a LEFT JOIN keeps ranges whose company
            // row is gone and flags them Deleted.
            if (param.IncludeDeletedRecords)
                byCompanyAndDate.Append(@"LEFT JOIN ");
            else
                byCompanyAndDate.Append(@"INNER JOIN ");
            // The leading newline keeps the join keyword appended just above separated from the
            // table name.
            byCompanyAndDate.Append(@"
                TwoStepCompany AS C ON C.CompanyID = D2C.CompanyID AND C.ClientID = D2C.ClientID
                INNER JOIN CNR.DiscountEffectiveDate AS ED ON ED.ClientCompanyDiscountID = D2C.ClientCompanyDiscountID
                LEFT JOIN PresetDiscounts AS P ON P.PresetDiscountID = D2C.PresetDiscountID
                LEFT JOIN PresetDiscounts AS EP ON EP.PresetDiscountID = ED.PresetDiscountID
                WHERE D2C.ClientID = @ClientId ");


            // Deleted assignments. The preset and range values come from columns stored on the
            // deleted tables rather than from joins to PresetDiscounts. The date table is LEFT
            // JOINed, so a deleted assignment with no ranges still appears, with NULL dates.
            // DeletedDiscountID is returned both as ClientCompanyDiscountID and in its own column,
            // and Deleted is always 1.
            var deletedClient = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, D2C.ClientID, D2C.DiscountPercent, D2C.PresetDiscountID, D2C.PresetDiscountName, D2C.PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, ED.EffDatePresetDiscountID, ED.EffDatePresetDiscountName, ED.EffDatePresetDiscountPercent,
                    D2C.DeletedDiscountID AS ClientCompanyDiscountID,
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyID ELSE C.CompanyID END AS CompanyID,  
                    CASE WHEN C.CompanyID IS NULL THEN D2C.CompanyName ELSE C.CompanyName END AS CompanyName,
                    CASE WHEN C.CompanyID IS NULL THEN D2C.IntegrationID2 ELSE C.IntegrationID2 END AS IntegrationID2,
                    1 AS Deleted, D2C.DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.DeletedClients2Discounts AS D2C ON D2C.DiscountID = D.DiscountID
                LEFT JOIN TwoStepCompany AS C ON C.CompanyID = D2C.CompanyID AND C.ClientID = D2C.ClientID
                LEFT JOIN CNR.DeletedDiscountEffectiveDate AS ED ON ED.DeletedClients2DiscountsID = D2C.DeletedDiscountID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE D2C.ClientID = @ClientId ");
            // Deleted date ranges with no company (ED.CompanyID IS NULL) whose discount is still
            // assigned to the client.
            var deletedOrphanDateRanges = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName,D.Description, ADF.BackOffice, ADF.PriceMethod, ED.ClientID, ED.DiscountPercent, ED.PresetDiscountID, ED.PresetDiscountName, ED.PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, ED.EffDatePresetDiscountID, ED.EffDatePresetDiscountName, ED.EffDatePresetDiscountPercent,
                    NULL AS ClientCompanyDiscountID, NULL AS CompanyID, NULL AS CompanyName, NULL AS IntegrationID2, 1 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID
                INNER JOIN CNR.DeletedDiscountEffectiveDate AS ED ON ED.DiscountID = D.DiscountID AND ED.ClientID = D2C.ClientID AND ED.CompanyID IS NULL
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE D2C.ClientID = @ClientId ");

            // Deleted date ranges that belong to a company, for discounts still assigned to the
            // client. The company fields come from TwoStepCompany when that row exists and
            // otherwise from the copies stored on the deleted range.
            var deletedDateRange = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName,D.Description, ADF.BackOffice, ADF.PriceMethod, ED.ClientID, ED.DiscountPercent, ED.PresetDiscountID, ED.PresetDiscountName, ED.PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, ED.EffDatePresetDiscountID, ED.EffDatePresetDiscountName, ED.EffDatePresetDiscountPercent,
                    NULL AS ClientCompanyDiscountID, 
                    CASE WHEN C.CompanyID IS NULL THEN ED.CompanyID ELSE C.CompanyID END AS CompanyID,  
                    CASE WHEN C.CompanyID IS NULL THEN ED.CompanyName ELSE C.CompanyName END AS CompanyName,
                    CASE WHEN C.CompanyID IS NULL THEN ED.IntegrationID2 ELSE C.IntegrationID2 END AS IntegrationID2,
                    1 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID
                INNER JOIN CNR.DeletedDiscountEffectiveDate AS ED ON ED.DiscountID = D.DiscountID AND ED.ClientID = D2C.ClientID
                LEFT JOIN TwoStepCompany AS C ON C.CompanyID = ED.CompanyID AND C.ClientID = ED.ClientID AND C.CompanyID = ED.CompanyID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE D2C.ClientID = @ClientId AND ED.CompanyID IS NOT NULL ");

            // Deleted company-less ranges whose discount is no longer assigned to the client. The
            // LEFT JOIN to Discounts2Clients combined with D2C.DiscountID IS NULL keeps only
            // ranges that have no matching assignment.
            var deletedOrphanDateRangesWithCompanies = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, ED.ClientID, ED.DiscountPercent, ED.PresetDiscountID, ED.PresetDiscountName, ED.PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, ED.EffDatePresetDiscountID, ED.EffDatePresetDiscountName, ED.EffDatePresetDiscountPercent,
                    NULL AS ClientCompanyDiscountID, NULL AS CompanyID, NULL AS CompanyName, NULL AS IntegrationID2, 1 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.DeletedDiscountEffectiveDate AS ED ON ED.DiscountID = D.DiscountID AND ED.ClientID = @ClientID AND ED.CompanyID IS NULL
                LEFT JOIN Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID AND D2C.ClientID = ED.ClientID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE ED.ClientID = @ClientId AND D2C.DiscountID IS NULL ");

            // Same anti-join as the statement above, but for deleted ranges that carry a company,
            // with the company fields resolved through TwoStepCompany where possible.
            var deletedOrphanDateRangesDateWithCompanies = new StringBuilder(@"
                SELECT
	                D.DiscountID, D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, ED.ClientID, ED.DiscountPercent, ED.PresetDiscountID, ED.PresetDiscountName, ED.PresetDiscountPercent,
                    ED.StartDate, ED.EndDate, ED.Value AS EffDatePercent, ED.EffDatePresetDiscountID, ED.EffDatePresetDiscountName, ED.EffDatePresetDiscountPercent,
                    NULL AS ClientCompanyDiscountID,
                    CASE WHEN C.CompanyID IS NULL THEN ED.CompanyID ELSE C.CompanyID END AS CompanyID,  
                    CASE WHEN C.CompanyID IS NULL THEN ED.CompanyName ELSE C.CompanyName END AS CompanyName,
                    CASE WHEN C.CompanyID IS NULL THEN ED.IntegrationID2 ELSE C.IntegrationID2 END AS IntegrationID2,
                    1 AS Deleted, NULL AS DeletedDiscountID
                FROM Discounts AS D
                INNER JOIN CNR.DeletedDiscountEffectiveDate AS ED ON ED.DiscountID = D.DiscountID AND ED.ClientID = @ClientID 
                LEFT JOIN TwoStepCompany AS C ON C.CompanyID = ED.CompanyID AND C.ClientID = ED.ClientID AND C.CompanyID = ED.CompanyID
                LEFT JOIN CNR.Discounts2Clients AS D2C ON D2C.DiscountID = D.DiscountID AND D2C.ClientID = ED.ClientID
                LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                WHERE ED.ClientID = @ClientId AND D2C.DiscountID IS NULL AND ED.CompanyID IS NOT NULL ");

            // Collects only the optional filter parameters; ClientId is added separately when the
            // command is built. Each filter block adds its parameter once, and the three date
            // blocks below exclude one another, so StartDate and EndDate are each added at most
            // once.
            var parameters = new List<SqlParameter>();

            #region Additional Where Statement Construction

            // ADF is LEFT JOINed, so a discount with no AdditionalDiscountFields row has a NULL
            // BackOffice; LIKE is never true for NULL, which means such discounts drop out
            // whenever this filter is set.
            if (!string.IsNullOrEmpty(param.BackOffice))
            {
                const string addBackofficeClause = " AND ADF.BackOffice LIKE @BackOffice ";

                baseQuery.Append(addBackofficeClause);
                withEffectiveDates.Append(addBackofficeClause);
                byCompany.Append(addBackofficeClause);
                byCompanyAndDate.Append(addBackofficeClause);
                deletedClient.Append(addBackofficeClause);
                deletedOrphanDateRanges.Append(addBackofficeClause);
                deletedDateRange.Append(addBackofficeClause);
                deletedOrphanDateRangesWithCompanies.Append(addBackofficeClause);
                deletedOrphanDateRangesDateWithCompanies.Append(addBackofficeClause);

                // The pattern bound to @BackOffice is whatever GetLikeString returns for the
                // search text, not the raw text.
                var backOfficeParam = new SqlParameter("BackOffice", GetLikeString(param.BackOffice));
                parameters.Add(backOfficeParam);
            }

            // Applied to all nine statements, because every one of them reads D.Description from
            // the Discounts table.
            if (!string.IsNullOrEmpty(param.Description))
            {
                const string addDescriptionClause = " AND D.Description LIKE @Description ";

                baseQuery.Append(addDescriptionClause);
                withEffectiveDates.Append(addDescriptionClause);
                byCompany.Append(addDescriptionClause);
                byCompanyAndDate.Append(addDescriptionClause);
                deletedClient.Append(addDescriptionClause);
                deletedOrphanDateRanges.Append(addDescriptionClause);
                deletedDateRange.Append(addDescriptionClause);
                deletedOrphanDateRangesWithCompanies.Append(addDescriptionClause);
                deletedOrphanDateRangesDateWithCompanies.Append(addDescriptionClause);

                var descriptionParam = new SqlParameter("Description", GetLikeString(param.Description));
                parameters.Add(descriptionParam);
            }

            // PriceMethods.None means no price-method filter is applied. As with BackOffice,
            // discounts without an AdditionalDiscountFields row are excluded once the filter is
            // active.
            if (param.PriceMethod != PriceMethods.None)
            {
                const string addPriceMethodClause = " AND ADF.PriceMethod = @PriceMethod ";

                baseQuery.Append(addPriceMethodClause);
                withEffectiveDates.Append(addPriceMethodClause);
                byCompany.Append(addPriceMethodClause);
                byCompanyAndDate.Append(addPriceMethodClause);
                deletedClient.Append(addPriceMethodClause);
                deletedOrphanDateRanges.Append(addPriceMethodClause);
                deletedDateRange.Append(addPriceMethodClause);
                deletedOrphanDateRangesWithCompanies.Append(addPriceMethodClause);
                deletedOrphanDateRangesDateWithCompanies.Append(addPriceMethodClause);

                // The enum is cast to int so that the parameter compares as a number against the
                // stored PriceMethod column.
                var priceMethodParam = new SqlParameter("PriceMethod", (int)param.PriceMethod);
                parameters.Add(priceMethodParam);
            }

            // apply this clause to all of the date range tables as we don't need to show any extra presets
            if (param.Inactive || param.Current || param.Future)
            {
                // Starting with "1 = 0" lets each flag append a plain OR term. With only Current
                // set, the fragment becomes "AND ( 1 = 0 OR (ED.StartDate < @CurrentDate AND
                // @CurrentDate < ED.EndDate) )". The enclosing if guarantees at least one term, so
                // the group never reduces to 1 = 0 alone.
                StringBuilder dateClause = new StringBuilder(" AND ( 1 = 0 ");
                // All three tests use strict comparisons, so a range that starts or ends exactly
                // at the current instant matches none of them. A NULL EndDate never counts as
                // inactive or current, and deletedClient rows with no joined range fail every
                // term.
                const string inactiveClause = " OR (ED.EndDate < @CurrentDate) ";
                const string currentClause = " OR (ED.StartDate < @CurrentDate AND @CurrentDate < ED.EndDate) ";
                const string futureClause = " OR (@CurrentDate < ED.StartDate ) ";

                if (param.Inactive)
                    dateClause.Append(inactiveClause);

                if (param.Current)
                    dateClause.Append(currentClause);

                if (param.Future)
                    dateClause.Append(futureClause);

                // Closes the parenthesis opened by "AND ( 1 = 0" so that the OR terms stay grouped
                // under a single AND.
                dateClause.Append(" ) ");

                // not inserting into baseQuery as they will only match for null date ranges
                withEffectiveDates.Append(dateClause);
                // byCompany is also left out, because it has no ED alias for these comparisons to
                // refer to.
                byCompanyAndDate.Append(dateClause);
                deletedClient.Append(dateClause);
                deletedOrphanDateRanges.Append(dateClause);
                deletedDateRange.Append(dateClause);
                deletedOrphanDateRangesWithCompanies.Append(dateClause);
                deletedOrphanDateRangesDateWithCompanies.Append(dateClause);

                // The current date comes from the application machine's local clock at the moment
                // the query is built, not from the database server.
                var currentDate = new SqlParameter("CurrentDate", DateTime.Now);
                parameters.Add(currentDate);
            }

            // The name filter applies to every statement, so it narrows live and deleted rows
            // alike.
            if (!string.IsNullOrEmpty(param.DiscountName))
            {
                const string addDiscountNameClause = " AND D.DiscountName LIKE @DiscountName ";

                baseQuery.Append(addDiscountNameClause);
                withEffectiveDates.Append(addDiscountNameClause);
                byCompany.Append(addDiscountNameClause);
                byCompanyAndDate.Append(addDiscountNameClause);
                deletedClient.Append(addDiscountNameClause);
                deletedOrphanDateRanges.Append(addDiscountNameClause);
                deletedDateRange.Append(addDiscountNameClause);
                deletedOrphanDateRangesWithCompanies.Append(addDiscountNameClause);
                deletedOrphanDateRangesDateWithCompanies.Append(addDiscountNameClause);

                var discountNameParam = new SqlParameter("DiscountName", GetLikeString(param.DiscountName));
                parameters.Add(discountNameParam);
            }

            // The preset name is checked against a different column in each family of statements.
            // Live rows join PresetDiscounts as P, while deleted rows carry a stored copy of the
            // name on D2C or ED.
            if (!string.IsNullOrEmpty(param.PresetDiscountName))
            {
                // P is LEFT JOINed, so live discounts with no preset have a NULL P.PresetName and
                // are excluded by this filter.
                const string basePresetNameClause = " AND P.PresetName LIKE @PresetDiscountName ";
                baseQuery.Append(basePresetNameClause);
                withEffectiveDates.Append(basePresetNameClause);
                byCompany.Append(basePresetNameClause);
                byCompanyAndDate.Append(basePresetNameClause);

                // In deletedClient, D2C is CNR.DeletedClients2Discounts, which stores the preset
                // name directly.
                const string clientDiscountPresetNameClause = " AND D2C.PresetDiscountName LIKE @PresetDiscountName ";
                deletedClient.Append(clientDiscountPresetNameClause);

                // The statements built on deleted date ranges take the name stored on the range
                // row.
                const string orphanDateRangesPresetNameClause = " AND ED.PresetDiscountName LIKE @PresetDiscountName ";
                deletedOrphanDateRanges.Append(orphanDateRangesPresetNameClause);
                deletedDateRange.Append(orphanDateRangesPresetNameClause);
                deletedOrphanDateRangesWithCompanies.Append(orphanDateRangesPresetNameClause);
                deletedOrphanDateRangesDateWithCompanies.Append(orphanDateRangesPresetNameClause);

                var presetNameParam = new SqlParameter("PresetDiscountName", GetLikeString(param.PresetDiscountName));
                parameters.Add(presetNameParam);
            }

            #region Date Range Clause -- a totoal nightmare to build

            // Only a start date was given: keep ranges that end on or after it, plus open-ended
            // ones. With StartDate 1 March, a range ending 28 February is dropped and one ending 1
            // March is kept.
            if (param.StartDate.HasValue)
            {
                if (!param.EndDate.HasValue)
                {
                    // add the date range records after the 1st querey
                    const string startDateClause = " AND (ED.EndDate >= @StartDate OR ED.EndDate IS NULL) ";
                    withEffectiveDates.Append(startDateClause);
                    byCompanyAndDate.Append(startDateClause);
                    deletedClient.Append(startDateClause);
                    deletedOrphanDateRanges.Append(startDateClause);
                    deletedDateRange.Append(startDateClause);
                    deletedOrphanDateRangesWithCompanies.Append(startDateClause);
                    deletedOrphanDateRangesDateWithCompanies.Append(startDateClause);

                    var startDateParam = new SqlParameter("StartDate", param.StartDate);
                    parameters.Add(startDateParam);
                }
            }

            // Only an end date was given: keep ranges that start on or before it, plus ranges with
            // no start.
            if (!param.StartDate.HasValue)
            {
                if (param.EndDate.HasValue)
                {
                    // add the date range records after the 1st querey
                    const string endDateclause = " AND (ED.StartDate <= @EndDate OR ED.StartDate IS NULL) ";
                    withEffectiveDates.Append(endDateclause);
                    byCompanyAndDate.Append(endDateclause);
                    deletedClient.Append(endDateclause);
                    deletedOrphanDateRanges.Append(endDateclause);
                    deletedDateRange.Append(endDateclause);
                    deletedOrphanDateRangesWithCompanies.Append(endDateclause);
                    deletedOrphanDateRangesDateWithCompanies.Append(endDateclause);

                    var endDateParam = new SqlParameter("EndDate", param.EndDate);
                    parameters.Add(endDateParam);
                }
            }

            // Both dates were given, so this is an overlap test: a range is kept unless it starts
            // after EndDate or ends before StartDate. For a search of 1–31 March, a range of 15
            // February–5 March is kept and one of 1–10 April is dropped. A range with a NULL
            // EndDate never passes, because the NOT of an unknown result is still unknown.
            if (param.StartDate.HasValue)
            {
                if (param.EndDate.HasValue)
                {
                    const string dateRangeClause = " AND (NOT (ED.StartDate > @EndDate OR ED.EndDate < @StartDate)) ";
                    withEffectiveDates.Append(dateRangeClause);
                    byCompanyAndDate.Append(dateRangeClause);

                    // the below come just for the orphan date records
                    const string orphanPadding = " AND (NOT (ED.StartDate > @EndDate OR ED.EndDate < @StartDate) OR (ED.StartDate IS NULL AND ED.EndDate IS NULL)) ";
                    deletedClient.Append(orphanPadding);
                    deletedOrphanDateRanges.Append(dateRangeClause);
                    deletedDateRange.Append(dateRangeClause);
                    deletedOrphanDateRangesWithCompanies.Append(dateRangeClause);
                    deletedOrphanDateRangesDateWithCompanies.Append(dateRangeClause);

                    // Both values are added here only, since the start-only and end-only blocks
                    // are skipped whenever both dates are present.
                    var startDateParam = new SqlParameter("StartDate", param.StartDate);
                    var endDateParam = new SqlParameter("EndDate", param.EndDate);
                    parameters.Add(startDateParam);
                    parameters.Add(endDateParam);
                }
            }

            #endregion

            // make sure nothing is returned by base query for a preset check.  
            // Static discounts cannot have preset discounts
            if (!string.IsNullOrEmpty(param.DateRangePreset))
            {
                // The live statements without dates are emptied because they have no range preset
                // to match. D.DiscountID IS NULL cannot satisfy their INNER JOIN on D.DiscountID,
                // so they return no rows. The dated live statements match on EP, the preset joined
                // to each range.
                const string basePresetDateRangeClause = " AND EP.PresetName LIKE @DateRangePreset ";
                baseQuery.Append(" AND D.DiscountID IS NULL ");
                withEffectiveDates.Append(basePresetDateRangeClause);
                byCompany.Append(" AND D.DiscountID IS NULL ");
                byCompanyAndDate.Append(basePresetDateRangeClause);

                // The deleted statements match on the range preset name stored in their ED table.
                // deletedClient rows with no joined range therefore drop out when this filter is
                // set.
                const string orphanPresetDateClause = " AND ED.EffDatePresetDiscountName LIKE @DateRangePreset ";
                deletedClient.Append(orphanPresetDateClause);
                deletedOrphanDateRanges.Append(orphanPresetDateClause);
                deletedDateRange.Append(orphanPresetDateClause);
                deletedOrphanDateRangesWithCompanies.Append(orphanPresetDateClause);
                deletedOrphanDateRangesDateWithCompanies.Append(orphanPresetDateClause);

                var dateRangePresetParam = new SqlParameter("DateRangePreset", GetLikeString(param.DateRangePreset));
                parameters.Add(dateRangePresetParam);
            }

            // Statements without company rows are emptied, and the company statements are
            // restricted to C.CompanyID. Because C may be LEFT JOINed, rows whose company row is
            // gone have a NULL C.CompanyID and are excluded by this filter even when deleted
            // records are requested.
            if ((param.Company != null) && (param.Company.CompanyID != Guid.Empty))
            {
                const string addCompanyClause = " AND C.CompanyID = @CompanyID ";
                baseQuery.Append(" AND D.DiscountID IS NULL ");
                withEffectiveDates.Append(" AND D.DiscountID IS NULL ");
                byCompany.Append(addCompanyClause);
                byCompanyAndDate.Append(addCompanyClause);
                deletedClient.Append(addCompanyClause);
                deletedOrphanDateRanges.Append(" AND D.DiscountID IS NULL ");
                deletedDateRange.Append(addCompanyClause);
                deletedOrphanDateRangesWithCompanies.Append(" AND D.DiscountID IS NULL ");
                deletedOrphanDateRangesDateWithCompanies.Append(addCompanyClause);

                var companyParam = new SqlParameter("CompanyID", param.Company.CompanyID);
                parameters.Add(companyParam);
            }

            #endregion

            // Holds the final SQL text. The SELECTs are placed between UNION separators, and
            // newlines keep each statement's trailing clause apart from the next keyword.
            var sb = new StringBuilder();
            // build query

            if ((param.Company != null) && (param.Company.CompanyID != Guid.Empty))
            {
                // With a company selected, only the statements that produce company rows take
                // part. UNION, unlike UNION ALL, also removes identical rows across the combined
                // statements.
                sb.Append(byCompany);
                sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                sb.Append(byCompanyAndDate);

                // When deleted records are requested, only the deleted statements that can carry a
                // company are added; the company-less orphan statements stay out of this branch.
                if (param.IncludeDeletedRecords)
                {
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedClient);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedDateRange);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedOrphanDateRangesDateWithCompanies);
                }
            }
            else
            {
                // Without a company, the client-level and company-level statements are combined,
                // so one search returns both kinds of assignment together.
                sb.Append(baseQuery);
                sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                sb.Append(withEffectiveDates);
                sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                sb.Append(byCompany);
                sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                sb.Append(byCompanyAndDate);

                // All five deleted-record statements take part in this branch, including the
                // company-less orphan ranges.
                if (param.IncludeDeletedRecords)
                {
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedClient);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedOrphanDateRanges);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedDateRange);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedOrphanDateRangesWithCompanies);
                    sb.Append(Environment.NewLine + " UNION " + Environment.NewLine);
                    sb.Append(deletedOrphanDateRangesDateWithCompanies);
                }
            }

            // The ORDER BY uses the output aliases and sorts the whole union. Within a discount
            // name, rows are ordered by company, then live before deleted (0 before 1), then by
            // start date. SQL Server sorts NULLs first in ascending order, so client-level rows
            // come before company rows and a row without a range comes before dated ones.
            sb.Append(" ORDER BY DiscountName, CompanyName, CompanyID, Deleted, DeletedDiscountID, StartDate ");

            // Filled in reader order, so the list keeps the sort order set by the ORDER BY.
            var discounts = new ClientCompanyDiscountList();
            // The using blocks dispose of the reader, the command and the connection even if
            // reading throws, and the reader is closed before its connection.
            using (var conn = new SqlConnection(brabeRenConnectionString))
            using (var cmd = new SqlCommand(sb.ToString(), conn))
            {
                conn.Open();
                cmd.CommandType = CommandType.Text;
                // ClientId is always required, because every one of the nine statements references
                // @ClientId.
                cmd.Parameters.Add(new SqlParameter("ClientId", param.ClientID));
                // The optional parameters are added after ClientId, and they must match exactly
                // the @names that the appended fragments introduced.
                cmd.Parameters.AddRange(parameters.ToArray());

                // execute the command and get the data into the datatable
                using (var sqlReader = cmd.ExecuteReader())
                {
                    // Each row builds its own objects and is added to the list without being
                    // merged with other rows for the same discount.
                    while (sqlReader.Read())
                    {
                        var discount = new Discount();
                        // This is an unboxing cast, so the column must come back as a non-null
                        // uniqueidentifier.
                        discount.DiscountID = (Guid)sqlReader["DiscountID"];
                        discount.DiscountName = sqlReader["DiscountName"].ToString();
                        if (sqlReader["Description"] != DBNull.Value)
                            discount.Description = sqlReader["Description"].ToString();

                        if (sqlReader["BackOffice"] != DBNull.Value)
                            discount.BackOffice = sqlReader["BackOffice"].ToString();
                        if (sqlReader["PriceMethod"] != DBNull.Value)
                            discount.PriceMethod = (PriceMethods)Enum.Parse(typeof(PriceMethods), sqlReader["PriceMethod"].ToString());

                        var clientCompanyDiscount = new ClientCompanyDiscount();
                        clientCompanyDiscount.SelectedDiscount = discount;
                        // A NULL here would turn into an empty string through DBNull.ToString, and
                        // the Guid constructor would then throw a FormatException.
                        clientCompanyDiscount.ClientID = new Guid(sqlReader["ClientID"].ToString());
                        // DiscountPercent must not be NULL; an empty string from DBNull would make
                        // float.Parse throw.
                        clientCompanyDiscount.DiscountPercent = float.Parse(sqlReader["DiscountPercent"].ToString());
                        // The preset is built only when a preset name is present. In that case
                        // PresetDiscountPercent must also be non-null, because it is parsed
                        // without a check.
                        if (sqlReader["PresetDiscountName"] != DBNull.Value)
                        {
                            // get the preset discount info
                            var presetDiscount = new PresetDiscount();
                            if (sqlReader["PresetDiscountID"] != DBNull.Value)
                                presetDiscount.PresetDiscountID = new Guid(sqlReader["PresetDiscountID"].ToString());
                            presetDiscount.PresetDiscountName = sqlReader["PresetDiscountName"].ToString();
                            presetDiscount.DiscountPercent = float.Parse(sqlReader["PresetDiscountPercent"].ToString());
                            clientCompanyDiscount.SelectedPresetDiscount = presetDiscount;
                        }

                        // Client-level rows, which have a NULL ClientCompanyDiscountID, get
                        // Guid.Empty here.
                        clientCompanyDiscount.ClientCompanyDiscountID = sqlReader["ClientCompanyDiscountID"].Equals(DBNull.Value)
                            ? Guid.Empty
                            : (Guid)sqlReader["ClientCompanyDiscountID"];

                        // A company object is attached only when the row carries a CompanyID. A
                        // NULL CompanyName becomes an empty string through ToString, and a NULL
                        // IntegrationID2 becomes an empty string explicitly.
                        if (sqlReader["CompanyID"] != DBNull.Value)
                        {
                            // get company info
                            var company = new Company();
                            company.CompanyID = new Guid(sqlReader["CompanyID"].ToString());
                            company.CompanyName = sqlReader["CompanyName"].ToString();
                            company.IntegrationID2 = sqlReader["IntegrationID2"].Equals(DBNull.Value)
                                ? string.Empty : sqlReader["IntegrationID2"].ToString();
                            clientCompanyDiscount.Company = company;
                        }

                        // Deleted is either a literal 0/1 or a CASE result, and Convert.ToBoolean
                        // maps any non-zero value to true.
                        clientCompanyDiscount.IsDeleted = Convert.ToBoolean(sqlReader["Deleted"]);

                        // Only deletedClient rows fill this column; every other statement returns
                        // NULL for it, and those rows leave the property unset.
                        if (sqlReader["DeletedDiscountID"] != DBNull.Value)
                            clientCompanyDiscount.DeletedClients2DiscountsID = new Guid(sqlReader["DeletedDiscountID"].ToString());

                        // StartDate alone decides whether an effective date is built, so a row
                        // that has an EndDate but no StartDate gets no effective date.
                        if (sqlReader["StartDate"] != DBNull.Value)
                        {
                            // get the effective date
                            var effDate = new ClientDiscountEffectiveDate();
                            effDate.StartDate = Convert.ToDateTime(sqlReader["StartDate"]);
                            // if the startdate is there, then the enddate is set by either the user as in an end date or an end-of-time set by the
                            // store procedures that load the data
                            if (sqlReader["EndDate"] != DBNull.Value)
                                effDate.EndDate = Convert.ToDateTime(sqlReader["EndDate"]);
                            else
                                effDate.EndDate = DateTime.MaxValue;
                            // A NULL range percent becomes 0.
                            if (sqlReader["EffDatePercent"] != DBNull.Value)
                                effDate.Percent = Convert.ToSingle(sqlReader["EffDatePercent"]);
                            else
                                effDate.Percent = 0f;
                            // As with the assignment preset, when a range preset name is present
                            // its percent must be non-null for Convert.ToSingle to succeed.
                            if (sqlReader["EffDatePresetDiscountName"] != DBNull.Value)
                            {
                                // get the preset discount info
                                var presetDiscount = new PresetDiscount();
                                if (sqlReader["EffDatePresetDiscountID"] != DBNull.Value)
                                    presetDiscount.PresetDiscountID = new Guid(sqlReader["EffDatePresetDiscountID"].ToString());
                                presetDiscount.PresetDiscountName = sqlReader["EffDatePresetDiscountName"].ToString();
                                presetDiscount.DiscountPercent = Convert.ToSingle(sqlReader["EffDatePresetDiscountPercent"]);

                                effDate.PresetDiscount = presetDiscount;
                            }

                            // set the client and discount guids
                            effDate.ClientID = clientCompanyDiscount.ClientID;
                            // The client and discount IDs are copied from the objects already
                            // built for this row, so the effective date points back to the same
                            // assignment.
                            effDate.DiscountID = clientCompanyDiscount.SelectedDiscount.DiscountID;

                            // now set on the main object as the active client effective date (the only one for now)
                            clientCompanyDiscount.CurrentClientDiscountEffectiveDate = effDate;
                            // The same object is both the current effective date and the only
                            // entry in EffectiveDates, because each row carries at most one range.
                            clientCompanyDiscount.EffectiveDates.Add(effDate);
                        }

                        discounts.Add(clientCompanyDiscount);
                    }
                }
            }

            // The list is returned after the reader and connection have been disposed; its entries
            // are plain objects already filled from the rows.
            return discounts;
        }
    }
}
