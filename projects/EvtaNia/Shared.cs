/*
 * Holds process-wide static state: SharePoint internal field names for the task and quote lists,
 * plus the current site, user, quote and task context. Its fields are public and mutable, so
 * whatever assigns them sets the context that other code reads. Nothing is assigned in this class
 * except QuoteSeries, which starts as an empty list.
 */
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Windows;
using System.Security.Cryptography;


namespace EvtaNia
{
    static class Shared
    {

        #region Fields

        //Tasks Fields
        public const string fldTasksContact = "CS_x0020_Tasks_x0020_Contact";
        /// <summary>
        /// Internal names encode each space as _x0020_, the hex code of a space, so
        /// CS_x0020_Tasks_x0020_Category stands for the display name CS Tasks Category. Queries and
        /// updates must use these internal names, not display names.
        /// </summary>
        public const string fldTasksTitle = "Title";
        public const string fldTasksCategory = "CS_x0020_Tasks_x0020_Category";
        public const string fldTasksDescription = "Body";
        public const string fldTasksStatus = "CS_x0020_Tasks_x0020_Status";
        /// <summary>
        /// This name is exactly 32 characters and ends partway through an escape, which matches how
        /// SharePoint shortens long internal names, so it must be used as written rather than
        /// rebuilt from a display name.
        /// </summary>
        public const string fldTasksTrackingNumber = "CS_x0020_Tasks_x0020_Tracking_x0";
        public const string fldTasksTeam = "Assigned_x0020_Team";
        public const string fldTasksRequestor = "CS_x0020_Tasks_x0020_Requestor";
        public const string fldTasksLocationId = "LocationID";
        public const string fldTasksAssignedTo = "AssignedTo";
        public const string fldTasksQuoteID = "QuoteID";
        public const string fldTasksFollowUpDate = "Follow_x0020_Up_x0020_Date";
        public const string fldTasksPriority = "Priority";
        public const string fldTasksPlant = "Plant";
        public const string fldTasksQuoteNumber = "Quote_x0020_Number";
        public const string fldTasksAssociatedCompany = "Associated_x0020_Company";
        public const string fldTasksAssociatedQuote = "Associated_x0020_Quote";

        //Quotes fields
        public const string fldQuotesFENMEROQuoteID = "Title";
        /// <summary>
        /// Title and Quote_x0020_Number appear among both the task and the quote constants; which
        /// list they refer to depends on the request they are used in.
        /// </summary>
        public const string fldQuotesQuoteNumber = "Quote_x0020_Number";
        public const string fldQuotesQuoteName = "Quote_x0020_Name";
        public const string fldQuotesCustomerNumber = "Customer_x0020_Number";
        public const string fldQuotesWLastServerUpdate = "Quote_x0020_Last_x0020_Modified";
        public const string fldQuotesProjectName = "Project_x0020_Name";
        public const string fldQuotesQuoteCreatedBy = "Quote_x0020_Created_x0020_By";
        public const string fldQuotesQuoteCreated = "Quote_x0020_Created";
        public const string fldQuotesTotalLines = "Total_x0020_Lines";
        public const string fldQuotesTotalList = "Total_x0020_List";
        public const string fldQuotesQuoteStatus = "Quote_x0020_Status";
        public const string fldQuotesQuoteType = "Quote_x0020_Type";
        public const string fldQuotesPOToMilenix = "PO_x0020_To_x0020_Milenix";

        #endregion







        public static string SiteId;
        


        //user information
        public static int User_ContactID;
        public static string User_FullName;
        public static string User_Email;
        public static string User_UserName;

        public static int QuoteSharePointID;
        public static int CompanySharePointID;

        public static string QuoteID;
        public static string ClientID;
        public static string QuoteNumber;
        public static string QuoteAccountNumber;
        public static string QuoteAccountStateAbbreviated;
        public static string QuoteLocation;
        public static string BradedorCRMTeam;
        public static string ManawaCRMTeam;
        public static string VistaLuxeALTeam;



        public static List<string> QuoteSeries = new List<string>();

        /// <summary>
        /// ExistingTasks and TasksList start null, so code that reads them depends on their being
        /// assigned first.
        /// </summary>
        public static DataTable ExistingTasks;


        public static Microsoft.Graph.List TasksList;

    }
}
