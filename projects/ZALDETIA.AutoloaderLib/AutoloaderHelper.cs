using System.IO.Compression;
using System.Net.NetworkInformation;

using System.Security.Authentication;
using System.Security.Principal;
using System.Windows.Forms;
using System.Xml.Serialization;
namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// This is an enumeration of all the timer events that are recorded against a logged in user
    /// </summary>
    public enum TimedInfoOperation
    {
        /// <summary>
        /// Nothing
        /// </summary>
        None = 0,
        /// <summary>
        /// Login
        /// </summary>
        Login = 1,
        /// <summary>
        /// Quote Save (Server-Side) DB procs
        /// </summary>
        QuoteSaveProcessing = 2,
        /// <summary>
        /// Quote Save (Client-Side) Proc
        /// </summary>
        QuoteSaveWorkflow = 3,
        /// <summary>
        /// Quote Order (Server-Side) DB procs
        /// </summary>
        QuoteOrderProcessing = 4,
        /// <summary>
        /// Quote Order (Client Side) Proc
        /// </summary>
        QuoteOrderWorkflow = 5,

        /// <summary>
        /// Quote Download (Server-Side) DB proc
        /// </summary>
        QuoteDownload = 6,

        /// <summary>
        /// Line Items DB Creation (Server-Side) DB proc
        /// </summary>
        LineCreated = 7,

        /// <summary>
        /// When Paradigm Plus is opened
        /// </summary>
        ParadigmPlusOpen = 8,
        /// <summary>
        /// Quote Copy (Server-Side) DB Procs
        /// </summary>
        QuoteCopyProcessing = 9,

        /// <summary>
        /// QUote Copy (CLient-Side) DB procs
        /// </summary>
        QuoteCopyWorkflow = 10,

        /// <summary>
        /// Quote alternate (Server-Side) DB proc
        /// </summary>
        QuoteAlternateProcessing = 11,

        /// <summary>
        /// Quote alternative (Client-Side) DB proc
        /// </summary>
        QuoteAlternateWorkflow = 12,

        /// <summary>
        /// Remote Server Connection
        /// </summary>
        RemoteServerConnection = 13,

        /// <summary>
        /// Authentication in AD
        /// </summary>
        Authentication = 14,

        /// <summary>
        /// Login Sync Completed
        /// </summary>
        LoginSync = 15,
        /// <summary>
        /// Retail Login Monitoring Items.
        /// </summary>
        RetailLogin = 16,

        /// <summary>
        /// View Report Monitoring on Server
        /// </summary>
        ViewReport = 17,

        /// <summary>
        /// Print Report Monitoring on Server
        /// </summary>
        PrintReport = 18,

        /// <summary>
        /// Line Copy Procedures kicks in
        /// </summary>
        LineCopyWorkflow = 19,

        /// <summary>
        /// Line Copy to Quote Procedures kicks in
        /// </summary>
        LineCopyToQuoteWorkflow = 20,

        /// <summary>
        /// Configurator event.
        /// </summary>
        ConfigurationAny = 10000,
        /// <summary>
        /// InitialyAccepted Config.
        /// </summary>
        ConfigurationAccepted = 10001,
        /// <summary>
        /// Config edits after first accept.
        /// </summary>
        ConfigurationEdited = 10002,
        /// <summary>
        /// Config accept to line to price.
        /// </summary>
        ConfigurationAcceptToLineItem = 10003,
        /// <summary>
        /// Config change on window question.
        /// </summary>
        WindowQuestionChange = 10004,
        /// <summary>
        /// Config change on wrapping question.
        /// </summary>
        WrappingQuestionChange = 10005,
        /// <summary>
        /// Config change on dimenstion on a window.
        /// </summary>
        WindowDimensionChange = 10006,
        /// <summary>
        /// Config change on dimenstion on a windowset.
        /// </summary>
        WindowsetDimensionChange = 10007,
        /// <summary>
        /// Config change on dimenstion on a windowgroup.
        /// </summary>
        WindowGroupDimensionChange = 10008,
        /// <summary>
        /// Config change on grille mtl.
        /// </summary>
        GrilleAppChange = 10009,
        /// <summary>
        /// Config change on grille pattern.
        /// </summary>
        GrillePatternChange = 10010,
        /// <summary>
        /// Config change on grille mtl question.
        /// </summary>
        GrilleAppQuestionChange = 10011,
        /// <summary>
        /// Config change on grille pattern question.
        /// </summary>
        GrillePatternQuestionChange = 10012,
        /// <summary>
        /// Config change on layout question.
        /// </summary>
        LayoutQuestionChange = 10013,
        /// <summary>
        /// Config pricing time.
        /// </summary>
        Pricing = 10014,
        /// <summary>
        /// Time taken to populate line item description
        /// </summary>
        LineItemDescription = 10015,

        /// <summary>
        /// Config change on layout
        /// </summary>
        StackUnit = 10016,

        /// <summary>
        /// Time taken to launch configurator for new line item
        /// </summary>
        ConfiguratorLaunchNew = 10017,

        /// <summary>
        /// Time taken to copy original product selection question to configuration due to low matching on DEC
        /// </summary>
        FinalProductSelectionAnswerToDEC = 10018,

        /// <summary>
        /// Config change on product selection question.
        /// </summary>
        ProductSelectionQuestionChange = 10019,

        /// <summary>
        /// Time taken to launch configurator for editing line item
        /// </summary>
        ConfiguratorLaunchEdit = 10020,
    }

    /// <summary>
    /// Members carry no explicit values, so they are numbered 0 to 4 in declaration order.
    /// Inserting or reordering a member shifts the numbers of those after it, which changes what
    /// any stored or transmitted integer maps to.
    /// </summary>
    public enum UnZipType
    {
        /// <summary>
        /// Invalid takes the value 0, so a field or default(UnZipType) that was never set reads as
        /// Invalid rather than as a real mode.
        /// </summary>
        Invalid,
        /// <summary>
        /// Plain decompression, with no Base64 step and no chunking.
        /// </summary>
        UnZip,
        /// <summary>
        /// The name pairs decompression with Base64 decoding. Chunked handling of the same pair has
        /// its own member below.
        /// </summary>
        UnZipUnBase64,
        UnZipUnBase64Chunk,
        /// <summary>
        /// This chunked variant without Base64 was appended after UnZipUnBase64Chunk, so it holds
        /// the value 4. Adding it earlier in the list would have renumbered the existing chunk
        /// mode.
        /// </summary>
        UnZipChunk
    }

    /// <summary>
    /// Internal is the first member and so the value 0. Any UserTypes field that is never assigned
    /// reads as Internal, not as External or Disconnected.
    /// </summary>
    public enum UserTypes
    {
        /// <summary>
        /// Users affiliated with Agency companies
        /// </summary>
        Internal,
        /// <summary>
        /// Conencted external user
        /// </summary>
        External,
        /// <summary>
        /// Disconnected external user
        /// </summary>
        Disconnected
    }

    /// <summary>
    /// Update is permitted based on the type of operation
    /// </summary>
    public enum UpdatePermissionType
    {
        /// <summary>
        /// None is 0 and is the default of an unassigned field, so nothing is permitted unless
        /// DotNet is set explicitly.
        /// </summary>
        None,
        /// <summary>
        /// DotNet update, Disconnect only update
        /// </summary>
        DotNet,
    }

    #region Zip formats
    /// <summary>
    /// Values run from Zip = 0 upward in declaration order. Zip is therefore the default for an
    /// unassigned field, and new formats go at the end so the existing numbers keep their meaning.
    /// </summary>
    public enum ZipTypes
    {
        /// <summary>
        /// Zip support without transforms
        /// </summary>
        Zip,
        /// <summary>
        /// zlib support
        /// </summary>
        Compression,
        /// <summary>
        /// GZip support
        /// </summary>
        GZip
    }
    #endregion

}
