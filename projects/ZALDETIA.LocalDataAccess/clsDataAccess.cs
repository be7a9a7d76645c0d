/*
 * Searches contacts, deletes saved line items, reads and writes disclaimers and
 * deferred-conversion records, and loads quotes with their project data and quote-to-quote links.
 * Contacts, preferences, deferred conversions and quote links are read through a DbConnection from
 * GetDBConnection, with commands built by DBFactory for m_eBraberenDBType. Line files, unit
 * configurations and project files are plain files under msSavePath, with the cache directory as a
 * second place to look for project files. The public disclaimer methods and the LoadQuote
 * overloads hold m_oLockObject, so they never run at the same time. The contact search, line
 * deletion, deferred-conversion save, project-file load and relationship loads take no lock. Every
 * LoadQuote overload ends in the main loader, which applies the quote file first and then adds
 * attachments, quote links, project data and customer prices.
 */
#define NEWDBACCESS                                                      
using System;                                                             
using ZALDETIA.IDataAccess;                                                    
using System.Data;                                                        
using System.Data.Common;                                                 
using System.Collections.Generic;                                         
using System.IO;                                                          
using System.Linq;                                                        
using Ionic.Zip;                                                          
using TormeVex;                                                  
using TormeVex.Security;                                         
using ZALDETIA.ApplicationConfiguration;                                       
using TormeVex.Quotation;                                        
                                                                          
namespace ZALDETIA.LocalDataAccess                                             
{                                                                         
                                                                          
  public partial class clsDataAccess : IDataAccess.IDataAccess            
  {                                                                       
    #region Client DataAccess                                             
    /// <summary>
    /// Returns the contacts matching all non-empty search parameters, joined with AND and compared
    /// with LIKE. If every value is empty, no WHERE clause is added and all contacts are returned.
    /// LocalDataEncryptionKey must not be null. An empty key disables encrypted search and
    /// decryption.
    /// </summary>
    public ClientsStructList SearchForContacts(SearchParmList searchParms, string LocalDataEncryptionKey, List<string> encryptedSPs)
    {                                                                     
      // The list that is returned. It stays empty when no row matches, and it is never null.
      ClientsStructList ContactsFound = new ClientsStructList();          
      string sqltext = "";                                                
                                                                          
      // This connection is used first for the column-name lookup and then for the search itself.
      // It is closed at the end of the method, or just before either ArgumentException is thrown.
      DbConnection localDatabaseConnection = GetDBConnection();           
                                                                          
      // load encryption/decryption                                       
      Encryption oLocalDataEncryption = null;                             
      // oLocalDataEncryption stays null for an empty key. Every later encryption and decryption
      // step tests that object rather than the key string.
      if (LocalDataEncryptionKey.Length > 0)                              
      {                                                                   
        oLocalDataEncryption = new Encryption(LocalDataEncryptionKey);    
      }                                                                   
                                                                          
      // All columns are selected because the row-reading loop below reads many of them by name,
      // including the E-prefixed encrypted copies.
      sqltext = "Select * from Contacts";                                 
      // Tracks whether WHERE has been written yet. The first parameter with a value gets WHERE and
      // each later one gets AND. Example: values "", "Sm*" and "Boston" for ShipName, ShipCity and
      // ShipZip skip the first entry. The second becomes "WHERE ShipCity LIKE @p0" with the value
      // "Sm%", and the third appends "AND ShipZip LIKE @p1".
      bool bHaveSearchValue = false;                                      
      // The column set is read once, before the loop, and is reused for every field check. Its
      // reader is disposed before the search reader below is opened on the same connection.
      HashSet<string> contactColumns = GetContactColumnNames(localDatabaseConnection);
      // Holds the parameters in the order their names are written into the SQL text. That order is
      // also the order in which they are added to the command.
      List<DbParameter> searchParameters = new List<DbParameter>();       
                                                                          
      // The order of searchParms sets the order of the conditions in the WHERE clause and the
      // numbering of the @p parameters.
      foreach (SearchParm searchParm in searchParms)                      
      {                                                                   
        string sValue = searchParm.Value;                                 
        // A Value must be non-null. Empty values are skipped and add no condition.
        if (sValue.Length > 0)                                            
        {                                                                 
          // The field name is put straight into the SQL text, so it must match a real Contacts
          // column, compared case-insensitively. An unknown or empty name throws instead of
          // running.
          if (string.IsNullOrEmpty(searchParm.SPValueName) || !contactColumns.Contains(searchParm.SPValueName))
          {                                                               
            // The throw skips the close at the end of the method, so the connection is released
            // here. No query has run at this point.
            CloseDBConnection(localDatabaseConnection);
            throw new ArgumentException("Unknown contact search field: " + searchParm.SPValueName);
          }                                                               
          // The value is encrypted from the raw search text before the wildcard rewrite below, so
          // the plain and encrypted columns are searched with different strings.
          string sEncryptedValue = "";                                    
          // encryptedSPs is read only when a key was given, so it may be null only when the key is
          // empty.
          if ((null != oLocalDataEncryption) && encryptedSPs.Contains(searchParm.SPValueName))
          {                                                               
            // A lone "*" on an encrypted field becomes a bare "%", so the encrypted column matches
            // every non-null value. Any other value is encrypted whole, with no wildcards, so the
            // encrypted column matches only stored text equal to that result.
            if (sValue == "*")                                            
            {                                                             
              sEncryptedValue = "%";                                      
            }                                                             
            else                                                          
            {                                                             
              sEncryptedValue = oLocalDataEncryption.Encrypt(sValue);     
            }                                                             
          }                                                               
          // Strip any literal "%" first, then turn "*" into "%". Example: "Sm*th%" becomes
          // "Sm%th". Reversing the two steps would delete the wildcards just created.
          sValue = sValue.Replace("%", "");                               
          sValue = sValue.Replace("*", "%");                              
                                                                          
          if (!bHaveSearchValue)                                          
          {                                                               
            // The leading and trailing spaces keep the keyword apart from the table name and from
            // the first condition.
            sqltext += " WHERE ";                                         
            bHaveSearchValue = true;                                      
          }                                                               
          else                                                            
          {                                                               
            sqltext += " AND ";                                           
          }                                                               
                                                                          
          // Parameter names come from the running count, so they stay unique. Example: the first
          // encrypted field uses @p0 (plain) and @p1 (encrypted), and the next field starts at
          // @p2.
          string valueParamName = "@p" + searchParameters.Count.ToString();
          // The parameter carries the rewritten value, in which "*" has become "%" and literal "%"
          // has been removed. The value is bound, not written into the text, so quotes in it need
          // no escaping.
          DbParameter valueParam = DBFactory.GetParameter(m_eBraberenDBType, valueParamName, sValue);
          valueParam.DbType = System.Data.DbType.String;                  
          searchParameters.Add(valueParam);                               
                                                                          
          // sEncryptedValue is non-empty only when a key was given and the field is listed in
          // encryptedSPs. This branch chooses between a two-column condition and a one-column
          // condition.
          if (sEncryptedValue != "")                                      
          {                                                               
            // The encrypted copy of a field lives in a column named "E" plus the field name. That
            // column must exist too, or the search throws.
            if (!contactColumns.Contains("E" + searchParm.SPValueName))   
            {                                                             
              CloseDBConnection(localDatabaseConnection);
              throw new ArgumentException("Unknown contact search field: E" + searchParm.SPValueName);
            }                                                             
            // searchParameters.Count is now one higher than when valueParamName was taken, so the
            // encrypted parameter always gets the next free number.
            string encryptedParamName = "@p" + searchParameters.Count.ToString();
            DbParameter encryptedParam = DBFactory.GetParameter(m_eBraberenDBType, encryptedParamName, sEncryptedValue);
            encryptedParam.DbType = System.Data.DbType.String;            
            searchParameters.Add(encryptedParam);                         
            // Either column may match, so rows saved before or after encryption are both found.
            sqltext += "(" + searchParm.SPValueName + " LIKE " + valueParamName + " OR E" + searchParm.SPValueName + " LIKE " + encryptedParamName + ")";
          }                                                               
          else                                                            
          {                                                               
            // Unencrypted fields, and every field when no key was given, are matched only against
            // their plain column.
            sqltext += searchParm.SPValueName + " LIKE " + valueParamName;
          }                                                               
                                                                          
        }                                                                 
      }                                                                   
                                                                          
      // The command is created only after the loop, so it gets the finished SQL text. Every
      // parameter whose name appears in that text is then attached.
      DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, sqltext, localDatabaseConnection);
      command.CommandType = System.Data.CommandType.Text;                 
      foreach (DbParameter searchParameter in searchParameters)           
      {                                                                   
        command.Parameters.Add(searchParameter);                          
      }                                                                   
      // Get the search result                                            
      System.Data.Common.DbDataReader oLocalDataReader = command.ExecuteReader();
      // Each row becomes a new ClientsStruct. A property whose column is NULL keeps the value the
      // new struct starts with.
      while (oLocalDataReader.Read())                                     
      {                                                                   
        ClientsStruct c = new ClientsStruct();                            
        // The reader is indexed by column name, so each column named in this loop must exist in
        // Contacts, or the lookup throws. The casts also need the stored type to match exactly,
        // for example a string for IntegrationID.
        if (oLocalDataReader["IntegrationID"] != System.DBNull.Value)     
        {                                                                 
          c.IntegrationID = (String)oLocalDataReader["IntegrationID"];    
        }                                                                 
        // With a key, a non-null encrypted column wins over the plain one. Without a key, or when
        // the encrypted column is null, the plain column is used. The same rule applies to every
        // E-prefixed field below.
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipName"] != System.DBNull.Value)
        {                                                                 
          // DecryptFromString takes the stored encrypted text and returns the plain value. The
          // plain ShipName column is not read at all in this case.
          c.ShipName = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipName"]);
        }                                                                 
        else if (oLocalDataReader["ShipName"] != System.DBNull.Value)     
        {                                                                 
          c.ShipName = (String)oLocalDataReader["ShipName"];              
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipAddr1"] != System.DBNull.Value)
        {                                                                 
          c.ShipAddr1 = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipAddr1"]);
        }                                                                 
        else if (oLocalDataReader["ShipAddr1"] != System.DBNull.Value)    
        {                                                                 
          c.ShipAddr1 = (String)oLocalDataReader["ShipAddr1"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipAddr2"] != System.DBNull.Value)
        {                                                                 
          c.ShipAddr2 = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipAddr2"]);
        }                                                                 
        else if (oLocalDataReader["ShipAddr2"] != System.DBNull.Value)    
        {                                                                 
          c.ShipAddr2 = (String)oLocalDataReader["ShipAddr2"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipCity"] != System.DBNull.Value)
        {                                                                 
          c.ShipCity = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipCity"]);
        }                                                                 
        else if (oLocalDataReader["ShipCity"] != System.DBNull.Value)     
        {                                                                 
          c.ShipCity = (String)oLocalDataReader["ShipCity"];              
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipCounty"] != System.DBNull.Value)
        {                                                                 
          c.ShipCounty = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipCounty"]);
        }                                                                 
        else if (oLocalDataReader["ShipCounty"] != System.DBNull.Value)   
        {                                                                 
          c.ShipCounty = (String)oLocalDataReader["ShipCounty"];          
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipZip"] != System.DBNull.Value)
        {                                                                 
          c.ShipZip = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipZip"]);
        }                                                                 
        else if (oLocalDataReader["ShipZip"] != System.DBNull.Value)      
        {                                                                 
          c.ShipZip = (String)oLocalDataReader["ShipZip"];                
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipState"] != System.DBNull.Value)
        {                                                                 
          c.ShipState = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipState"]);
        }                                                                 
        else if (oLocalDataReader["ShipState"] != System.DBNull.Value)    
        {                                                                 
          c.ShipState = (String)oLocalDataReader["ShipState"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipCountry"] != System.DBNull.Value)
        {                                                                 
          c.ShipCountry = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipCountry"]);
        }                                                                 
        else if (oLocalDataReader["ShipCountry"] != System.DBNull.Value)  
        {                                                                 
          c.ShipCountry = (String)oLocalDataReader["ShipCountry"];        
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipPhone"] != System.DBNull.Value)
        {                                                                 
          c.ShipPhone = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipPhone"]);
        }                                                                 
        else if (oLocalDataReader["ShipPhone"] != System.DBNull.Value)    
        {                                                                 
          c.ShipPhone = (String)oLocalDataReader["ShipPhone"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipFax"] != System.DBNull.Value)
        {                                                                 
          c.ShipFax = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipFax"]);
        }                                                                 
        else if (oLocalDataReader["ShipFax"] != System.DBNull.Value)      
        {                                                                 
          c.ShipFax = (String)oLocalDataReader["ShipFax"];                
        }                                                                 
                                                                          
        if (oLocalDataReader["ShipDiscount"] != System.DBNull.Value)      
        {                                                                 
          // The column comes back as a double and is narrowed to float, so precision beyond float
          // is lost.
          c.ShipDiscount = (float)(double)oLocalDataReader["ShipDiscount"];
        }                                                                 
                                                                          
        // ShipPaymentTerm has no encrypted copy and is always read from its plain column.
        if (oLocalDataReader["ShipPaymentTerm"] != System.DBNull.Value)   
        {                                                                 
          c.ShipPaymentTerm = (String)oLocalDataReader["ShipPaymentTerm"];
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EShipCustomerInfo"] != System.DBNull.Value)
        {                                                                 
          c.ShipCustomerInfo = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EShipCustomerInfo"]);
        }                                                                 
        else if (oLocalDataReader["ShipCustomerInfo"] != System.DBNull.Value)
        {                                                                 
          c.ShipCustomerInfo = (String)oLocalDataReader["ShipCustomerInfo"];
        }                                                                 
                                                                          
        // Lot is read only from its plain column, whatever the key.
        if (oLocalDataReader["Lot"] != System.DBNull.Value)               
        {                                                                 
          c.Lot = (String)oLocalDataReader["Lot"];                        
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillName"] != System.DBNull.Value)
        {                                                                 
          c.BillName = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillName"]);
        }                                                                 
        else if (oLocalDataReader["BillName"] != System.DBNull.Value)     
        {                                                                 
          c.BillName = (String)oLocalDataReader["BillName"];              
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillAddr1"] != System.DBNull.Value)
        {                                                                 
          c.BillAddr1 = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillAddr1"]);
        }                                                                 
        else if (oLocalDataReader["BillAddr1"] != System.DBNull.Value)    
        {                                                                 
          c.BillAddr1 = (String)oLocalDataReader["BillAddr1"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillAddr2"] != System.DBNull.Value)
        {                                                                 
          c.BillAddr2 = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillAddr2"]);
        }                                                                 
        else if (oLocalDataReader["BillAddr2"] != System.DBNull.Value)    
        {                                                                 
          c.BillAddr2 = (String)oLocalDataReader["BillAddr2"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillCity"] != System.DBNull.Value)
        {                                                                 
          c.BillCity = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillCity"]);
        }                                                                 
        else if (oLocalDataReader["BillCity"] != System.DBNull.Value)     
        {                                                                 
          c.BillCity = (String)oLocalDataReader["BillCity"];              
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillCounty"] != System.DBNull.Value)
        {                                                                 
          c.BillCounty = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillCounty"]);
        }                                                                 
        else if (oLocalDataReader["BillCounty"] != System.DBNull.Value)   
        {                                                                 
          c.BillCounty = (String)oLocalDataReader["BillCounty"];          
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillZip"] != System.DBNull.Value)
        {                                                                 
          c.BillZip = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillZip"]);
        }                                                                 
        else if (oLocalDataReader["BillZip"] != System.DBNull.Value)      
        {                                                                 
          c.BillZip = (String)oLocalDataReader["BillZip"];                
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillState"] != System.DBNull.Value)
        {                                                                 
          c.BillState = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillState"]);
        }                                                                 
        else if (oLocalDataReader["BillState"] != System.DBNull.Value)    
        {                                                                 
          c.BillState = (String)oLocalDataReader["BillState"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillCountry"] != System.DBNull.Value)
        {                                                                 
          c.BillCountry = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillCountry"]);
        }                                                                 
        else if (oLocalDataReader["BillCountry"] != System.DBNull.Value)  
        {                                                                 
          c.BillCountry = (String)oLocalDataReader["BillCountry"];        
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillPhone"] != System.DBNull.Value)
        {                                                                 
          c.BillPhone = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillPhone"]);
        }                                                                 
        else if (oLocalDataReader["BillPhone"] != System.DBNull.Value)    
        {                                                                 
          c.BillPhone = (String)oLocalDataReader["BillPhone"];            
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillFax"] != System.DBNull.Value)
        {                                                                 
          c.BillFax = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillFax"]);
        }                                                                 
        else if (oLocalDataReader["BillFax"] != System.DBNull.Value)      
        {                                                                 
          c.BillFax = (String)oLocalDataReader["BillFax"];                
        }                                                                 
                                                                          
        if ((null != oLocalDataEncryption) && oLocalDataReader["EBillCustomerInfo"] != System.DBNull.Value)
        {                                                                 
          c.BillCustomerInfo = oLocalDataEncryption.DecryptFromString((String)oLocalDataReader["EBillCustomerInfo"]);
        }                                                                 
        else if (oLocalDataReader["BillCustomerInfo"] != System.DBNull.Value)
        {                                                                 
          c.BillCustomerInfo = (String)oLocalDataReader["BillCustomerInfo"];
        }                                                                 
                                                                          
        // The ClientID column must hold a Guid for this unboxing cast to succeed.
        if (oLocalDataReader["ClientID"] != System.DBNull.Value)          
        {                                                                 
          c.ClientID = (Guid)oLocalDataReader["ClientID"];                
        }                                                                 
                                                                          
        if (oLocalDataReader["BillingAsShip"] != System.DBNull.Value)     
        {                                                                 
          // Flags are stored as integers. Zero means false and any other value means true.
          c.BillingSameAsShipping = Convert.ToBoolean((int)oLocalDataReader["BillingAsShip"]);
        }                                                                 
                                                                          
        if (oLocalDataReader["HavePreferences"] != System.DBNull.Value)   
        {                                                                 
          c.HavePreferences = Convert.ToBoolean((int)oLocalDataReader["HavePreferences"]);
        }                                                                 
                                                                          
        // The Disclaimer column is stored in DisclaimerPreference and is not decrypted.
        if (oLocalDataReader["Disclaimer"] != System.DBNull.Value)        
        {                                                                 
          c.DisclaimerPreference = (String)oLocalDataReader["Disclaimer"];
        }                                                                 
                                                                          
        if (oLocalDataReader["CustAccountID"] != System.DBNull.Value)     
        {                                                                 
          // Convert.ToInt32 accepts any numeric column width here, unlike the direct casts above.
          c.CustAccountID = Convert.ToInt32(oLocalDataReader["CustAccountID"]);
        }                                                                 
                                                                          
        // The column holds bytes. UnZipData is called here without a password, unlike the project
        // file load further down, which passes cPassword.
        if (oLocalDataReader["ShipBrandDiscountsComp"] != System.DBNull.Value)
        {                                                                 
          // The brand discounts are stored as a compressed serialization and must be unzipped
          // before loading.
          c.ShipBrandDiscounts.LoadSerialization(Zip.UnZipData((byte[])oLocalDataReader["ShipBrandDiscountsComp"]));
        }                                                                 
                                                                          
        // VM1-4041 Added the following columns to support master account-related changes                                                                          
        if (oLocalDataReader["ShipFirstName"] != System.DBNull.Value)     
        {                                                                 
          // The first name, last name and email are read only from plain columns, with no
          // E-prefixed fallback.
          c.ShipFirstName = (String)oLocalDataReader["ShipFirstName"];    
        }                                                                 
                                                                          
        if (oLocalDataReader["ShipLastName"] != System.DBNull.Value)      
        {                                                                 
          c.ShipLastName = (String)oLocalDataReader["ShipLastName"];      
        }                                                                 
                                                                          
        if (oLocalDataReader["ShipEmail"] != System.DBNull.Value)         
        {                                                                 
          c.ShipEmail = (String)oLocalDataReader["ShipEmail"];            
        }                                                                 
                                                                          
        // Called only after every shipping field is filled, so the contact view is built from the
        // complete record.
        c.ShippingToContact();                                            
        // Contacts are added in the order the reader returns them. The query has no ORDER BY, so
        // that order is whatever the database gives.
        ContactsFound.Add(c);                                             
      }                                                                   
      // The reader is closed before the connection.
      oLocalDataReader.Close();                                           
      CloseDBConnection(localDatabaseConnection);                         
      return ContactsFound;                                               
    }                                                                     
                                                                          
    /// <summary>
    /// Returns the Contacts column names in a case-insensitive set. "WHERE 1 = 0" yields the schema
    /// with no rows, so the cost does not grow with table size.
    /// </summary>
    private HashSet<string> GetContactColumnNames(DbConnection connection)
    {                                                                     
      // The comparison ignores case, so a search field named "shipname" passes the check for a
      // column stored as "ShipName".
      HashSet<string> columns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
      // The connection passed in is reused, not opened again, and it stays open for the caller.
      // The reader is disposed by the using block before this method returns.
      DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "Select * from Contacts WHERE 1 = 0", connection);
      command.CommandType = System.Data.CommandType.Text;                 
      using (DbDataReader reader = command.ExecuteReader())               
      {                                                                   
        for (int i = 0; i < reader.FieldCount; i++)                       
        {                                                                 
          // GetName returns each column's name by ordinal. FieldCount covers every column of the
          // table, because the query selects all of them.
          columns.Add(reader.GetName(i));                                 
        }                                                                 
      }                                                                   
      return columns;                                                     
    }                                                                     
    #endregion                                                            
                                                                          
    #region LineItemMaster DataAccess                                     
    /// <summary>
    /// Removes a line from the cache (when enabled), its drawings, its line file and its unit
    /// configuration file. Missing folders or files are skipped, and the result is always true.
    /// </summary>
    public bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID)            
    {                                                                     
      // The cache entry is removed first and independently of the files. A cache deletion happens
      // even when no files are found below.
      if (m_oCacheOptions.Enabled)                                        
      {                                                                   
        DeleteLineItemMasterFromCache(oIMid, QuoteID);                    
      }                                                                   
                                                                          
      // msSavePath is joined without a separator, so it must already end with one. The line file
      // path is msSavePath + "<QuoteID>-D\\Lines\\<oIMid>", where each ID is the Guid's default
      // hyphenated text.
      string quoteDir = QuoteID.ToString() + "-D\\";                      
      string QuoteFileDir = "Lines\\";                                    
      if (Directory.Exists(msSavePath + quoteDir + QuoteFileDir))         
      {                                                                   
        // Only the ID is set here. LoadLineItemMaster fills in the rest of the line from the
        // quote's saved data.
        clsLineItemMaster oLIM = new clsLineItemMaster();                 
        oLIM.LineItemMasterID = oIMid;                                    
        // The line must be loaded before its file is deleted, because the drawing files to remove
        // are taken from the loaded line. If the load fails, the drawings are left in place.
        if (LoadLineItemMaster(ref oLIM, QuoteID) == true)                
        {                                                                 
          // The drawing folder sits beside Lines inside the same quote folder. DeleteDrawingFiles
          // gets the loaded line so that it can find that line's drawing files.
          DeleteDrawingFiles(oLIM, msSavePath + quoteDir + "LineItemDrawings\\");
        }                                                                 
        // The line file is named by the bare Guid, with no extension.
        if (File.Exists(msSavePath + quoteDir + QuoteFileDir + oIMid.ToString()))
        {                                                                 
          File.Delete(msSavePath + quoteDir + QuoteFileDir + oIMid.ToString()); 
        }                                                                 
      }                                                                   
      // The unit configuration file sits outside the quote folder and is removed even when the
      // quote's Lines folder does not exist.
      string configsaveDir = "UnitConfigurations\\";                      
      // Unit configuration files are keyed by the line ID alone, under a folder at the root of
      // msSavePath rather than inside the quote folder.
      if (Directory.Exists(msSavePath + configsaveDir))                   
      {                                                                   
        if (File.Exists(msSavePath + configsaveDir + oIMid.ToString()))   
        {                                                                 
          File.Delete(msSavePath + configsaveDir + oIMid.ToString());     
        }                                                                 
      }                                                                   
      // There is no false path. A missing folder or file is simply skipped.
      return true;                                                        
    }                                                                     
    #endregion                                                            
                                                                          
    #region Disclaimer Data Access                                        
    /// <summary>
    /// Returns the Data of the first AppPreferences row for the current user. Returns "" when no
    /// row exists or Data is NULL.
    /// </summary>
    private string GetDisclaimer(DbConnection pplusConn)                  
    {                                                                     
      string sqlstr;                                                      
      DbCommand cmd;                                                      
      System.Data.DataSet dataset = new System.Data.DataSet();            
      String sDisclaimer = "";                                            
      // The row is matched on gUserID, whose text form is placed inside quotes in the SQL text.
      sqlstr = "Select * from AppPreferences where UserID = '" + gUserID.ToString() + "'";
      cmd = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
      cmd.CommandType = System.Data.CommandType.Text;                     
      // The adapter is disposed once Fill has run. The filled DataSet stays usable after that.
      using (DbDataAdapter da = DBFactory.GetDataAdapter(m_eBraberenDBType, cmd))
      {                                                                   
        dataset = new System.Data.DataSet();                              
        // Fill the data adapter                                          
        da.Fill(dataset, "AppPreferences");                               
      }                                                                   
      // Only the first row is used. If the user has several AppPreferences rows, the rest are
      // ignored. Tables[0] is the table that Fill created under the name AppPreferences in the new
      // DataSet.
      if (dataset.Tables[0].Rows.Count > 0 && dataset.Tables[0].Rows[0].IsNull("Data") == false)
      {                                                                   
        sDisclaimer = (String)dataset.Tables[0].Rows[0]["Data"];          
      }                                                                   
      return sDisclaimer;                                                 
    }                                                                     
                                                                          
    /// <summary>
    /// Serialized on m_oLockObject with the other disclaimer and quote operations.
    /// </summary>
    public string GetDisclaimer()                                         
    {                                                                     
      // The connection is opened inside the lock, and the using block disposes it even if the
      // query throws.
      lock (m_oLockObject)                                                
      {                                                                   
        string sDisclaimer = "";                                          
        using (DbConnection pplusConn = GetDBConnection())                
        {                                                                 
          sDisclaimer = GetDisclaimer(pplusConn);                         
        }                                                                 
        return sDisclaimer;                                               
                                                                          
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Returns the per-quote disclaimer, or "" when there is no row or Data is NULL.
    /// </summary>
    public string GetQuoteDisclaimer(Guid QuoteID)                        
    {                                                                     
      lock (m_oLockObject)                                                
      {                                                                   
        string sqlstr;                                                    
        DbCommand cmd;                                                    
        System.Data.DataSet dataset = new System.Data.DataSet();          
        String sDisclaimer = "";                                          
                                                                          
        DbConnection pplusConn = GetDBConnection();                       
                                                                          
        // GetGuidSyntax writes the QuoteID as a literal in the form that m_eBraberenDBType
        // expects.
        sqlstr = "Select * from QuoteAppPreferences where QuoteID = " 
                 + SQLHelper.GetGuidSyntax(m_eBraberenDBType, QuoteID);
        cmd = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
        cmd.CommandType = System.Data.CommandType.Text;                   
        using (DbDataAdapter da = DBFactory.GetDataAdapter(m_eBraberenDBType, cmd))
        {                                                                 
          dataset = new System.Data.DataSet();                            
          // Fill the data adapter                                        
          da.Fill(dataset, "QuoteAppPreferences");                        
        }                                                                 
        // Same rule as the general disclaimer: the first row's Data is used, and a missing row or
        // a NULL value gives "".
        if (dataset.Tables[0].Rows.Count > 0 && dataset.Tables[0].Rows[0].IsNull("Data") == false)
        {                                                                 
          sDisclaimer = (String)dataset.Tables[0].Rows[0]["Data"];        
        }                                                                 
        // The connection is closed before the result is returned, while the lock is still held.
        CloseDBConnection(pplusConn);                                     
        return sDisclaimer;                                               
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Inserts records whose ID is not among the existing ones and updates the rest. Records absent
    /// from the list are left untouched. The cached list is cleared before reading the existing
    /// records and again after writing.
    /// </summary>
    public bool SaveDeferredConversionData(DeferredConversionDataList deferredConversionData)
    {                                                                     
      m_lDeferredConversionData = null;                                   
      // The existing records are read before this method opens its own connection, and this list
      // decides insert or update for every record in the loop.
      DeferredConversionDataList original        = GetDeferredConversionData();
      using (DbConnection connection             = GetDBConnection())   
      using (DbCommand    command                = DBFactory.GetCommand(m_eBraberenDBType))
      {                                                                   
        command.CommandType                      = System.Data.CommandType.Text;
        command.Connection                       = connection;          
        // The three parameters are created once and reused. Only their values change for each
        // record, and the CommandText switches between the insert and update statements. They have
        // no names, because the "?" markers bind by position.
        DbParameter name                         = DBFactory.GetParameter(m_eBraberenDBType);
        name.DbType                              = System.Data.DbType.String;
        command.Parameters.Add(name);                                     
        DbParameter completed                    = DBFactory.GetParameter(m_eBraberenDBType);
        command.Parameters.Add(completed);                                
        DbParameter          deferredConversionID= DBFactory.GetParameter(m_eBraberenDBType);
        deferredConversionID.DbType              = System.Data.DbType.Int32;
        command.Parameters.Add(deferredConversionID);                     
        // The "?" parameters are bound by position. Both statements must keep the order Name,
        // Completed, ID, which is why the insert lists ID last.
        string               deferredConversionUpdateSQL = "UPDATE DeferredConversions SET Name = ?, Completed = ? WHERE ID = ?";
        string               deferredConversionInsertSQL = "INSERT INTO DeferredConversions (Name, Completed, ID) VALUES (?, ?, ?)";
        // Example: the stored IDs are 1 and 2, and the input has IDs 2 and 3. ID 2 is sent through
        // UPDATE, ID 3 through INSERT, and row 1 stays as it was.
        foreach (DeferredConversionData deferredConversion in deferredConversionData)
        {                                                                 
          name.Value                             = deferredConversion.Name;
          // Completed is stored as an integer: 1 for true, 0 for false.
          completed.Value                        = Convert.ToInt32(deferredConversion.Completed);
          deferredConversionID.Value             = deferredConversion.ID;
          // The existing list is read once before the loop. If the same new ID appears twice in
          // the input, both occurrences take the insert path.
          command.CommandText                    = original.FirstOrDefault(conversion => conversion.ID == deferredConversion.ID) == null ? deferredConversionInsertSQL : deferredConversionUpdateSQL;
          // Each record is written as soon as it is reached. If one statement throws, the loop
          // stops, and the records already written stay in the table.
          command.ExecuteNonQuery();                                      
        }                                                                 
      }                                                                   
      // Clearing the held list again makes the next GetDeferredConversionData call read the rows
      // just written.
      m_lDeferredConversionData = null;                                   
      // The method returns true whenever the loop finishes. Failures surface only as exceptions.
      return true;                                                        
    }                                                                     
                                                                          
    /// <summary>
    /// The private overload does the upsert. This wrapper adds the lock and owns the connection.
    /// </summary>
    public void SaveDisclaimer(string Disclaimer)                         
    {                                                                     
      lock (m_oLockObject)                                                
      {                                                                   
        using (DbConnection pplusConn = GetDBConnection())                
        {                                                                 
          SaveDisclaimer(pplusConn, Disclaimer);                          
          // The explicit close comes before the using block disposes the connection.
          CloseDBConnection(pplusConn);                                   
        }                                                                 
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Writes the user's general disclaimer into the first matching AppPreferences row, or into a
    /// new row with a fresh ID. A null or empty disclaimer is stored as NULL, which GetDisclaimer
    /// reads back as "".
    /// </summary>
    private void SaveDisclaimer(DbConnection localDatabaseConnection, string disclaimer)
    {                                                                     
      DataRow row                                = null;                
      bool newrow                                = false;               
      // Unlike the read path, the user ID here is bound as a parameter, not written into the SQL
      // text.
      string sqlStr                              = "Select * from AppPreferences where UserID = @UserID";
      DbCommand command                          = DBFactory.GetCommand(m_eBraberenDBType, sqlStr, localDatabaseConnection);
      // The lookup uses the UserID property, bound with DbType Guid.
      DbParameter parameter                      = DBFactory.GetParameter(m_eBraberenDBType, "@UserID", UserID);
      parameter.DbType                           = System.Data.DbType.Guid;
      command.Parameters.Add(parameter);                                
      command.CommandType                        = System.Data.CommandType.Text;
      using (DbDataAdapter da                    = DBFactory.GetDataAdapter(m_eBraberenDBType, command))
      {                                                                 
        // Generates the adapter's insert and update commands, which da.Update needs to write the
        // changed row.
        DBFactory.BuildCommand(m_eBraberenDBType, da);               
        System.Data.DataSet dataset              = new System.Data.DataSet();
        da.Fill(dataset, "AppPreferences");                             
        // Only the first matching row is changed. Any further rows for the same user stay as they
        // were.
        if (dataset.Tables[0].Rows.Count > 0) 
        {                                                               
          row                                    = dataset.Tables[0].Rows[0];
        } 
        else //make a new row                                           
        {                                                               
          row                                    = dataset.Tables[0].NewRow();
          // A new row gets a fresh Guid as its ID. No existing ID is reused.
          row["ID"]                              = Guid.NewGuid();      
          newrow                                 = true;                
        }                                                               
        // The UserID column is set from gUserID on both the new row and an existing row.
        row["UserID"]                            = gUserID;             
        // Name is always "disclaimer". The read path does not filter on Name and takes the first
        // row for the user.
        row["Name"]                              = "disclaimer";        
        if (!string.IsNullOrEmpty(disclaimer))                          
        {                                                               
          row["Data"]                            = disclaimer;          
        }                                                               
        else                                                            
        {                                                               
          row["Data"]                            = System.DBNull.Value; 
        }                                                               
        // A new row must be added to the table, or Update has nothing to insert.
        if (newrow)                                                     
          dataset.Tables[0].Rows.Add(row);                              
        // Update sends an UPDATE for a row that was changed after loading and an INSERT for a row
        // added to the table.
        da.Update(dataset, "AppPreferences");                           
      }                                                                 
    }                                                                     
                                                                          
    /// <summary>
    /// Same upsert as the general disclaimer, keyed by QuoteID in QuoteAppPreferences. A null or
    /// empty text is stored as NULL.
    /// </summary>
    public void SaveDisclaimer(string Disclaimer, Guid QuoteID)           
    {                                                                     
      // Holds the same lock as the other disclaimer and quote operations while the per-quote row
      // is read and written.
      lock (m_oLockObject)                                                
      {                                                                   
        string sqlstr;                                                    
        DbCommand cmd;                                                    
        System.Data.DataSet dataset                = new System.Data.DataSet();
        System.Data.DataRow row                    = null;                
        bool newrow                                = false;               
                                                                          
        DbConnection pplusConn                     = GetDBConnection();   
                                                                          
        // The QuoteID is written into the SQL text through GetGuidSyntax, in the same way as in
        // GetQuoteDisclaimer.
        sqlstr                                     = "Select * from QuoteAppPreferences where quoteid = "
                                                     + SQLHelper.GetGuidSyntax(m_eBraberenDBType, QuoteID);
        cmd                                        = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
        cmd.CommandType                            = System.Data.CommandType.Text;
        // The adapter is created outside the try, and the finally block disposes it whether Fill
        // or Update throws.
        DbDataAdapter da                           = DBFactory.GetDataAdapter(m_eBraberenDBType, cmd);
        try                                                               
        {                                                                 
          dataset                                  = new System.Data.DataSet();
          // The insert and update commands are built before Fill, as in the general disclaimer
          // save, so that Update can write the row.
          DBFactory.BuildCommand(m_eBraberenDBType, da);               
          // Fill the data adapter                                        
          da.Fill(dataset, "QuoteAppPreferences");                        
          if (dataset.Tables[0].Rows.Count > 0) 
          {                                                               
            row                                    = dataset.Tables[0].Rows[0];
          } 
          else //make a new row                                           
          {                                                               
            row                                    = dataset.Tables[0].NewRow();
            row["ID"]                              = Guid.NewGuid();      
            newrow                                 = true;                
          }                                                               
          // QuoteID is written on both the new row and an existing row.
          row["QuoteID"]                           = QuoteID;             
          row["Name"]                              = "disclaimer";        
          // The null and empty check is written out here. It treats those values the same way as
          // string.IsNullOrEmpty in the other overload.
          if (Disclaimer != null && Disclaimer.Length > 0)                
          {                                                               
            row["Data"]                            = Disclaimer;          
          }                                                               
          else                                                            
          {                                                               
            row["Data"]                            = System.DBNull.Value; 
          }                                                               
          if (newrow)                                                     
            dataset.Tables[0].Rows.Add(row);                              
          // Writes the single changed or added row back to QuoteAppPreferences.
          da.Update(dataset, "QuoteAppPreferences");                      
        }                                                                 
        finally                                                           
        {                                                                 
          if (da != null) da.Dispose();                                   
        }                                                                 
                                                                          
        // The connection is closed after the adapter has been disposed, still inside the lock.
        CloseDBConnection(pplusConn);                                     
      }                                                                   
    }                                                                     
    #endregion                                                            
                                                                          
    #region QuotationData DataAccess                                      
    /// <summary>
    /// Loads a quote from a given file path. The line-items-loaded flag is cleared whether or not
    /// the file was read.
    /// </summary>
    public bool LoadQuote(string FileNameAndPath, ref clsQuotation oQD)   
    {                                                                     
      lock (m_oLockObject)                                                
      {                                                                   
        bool bRet                                  = false;               
                                                                          
        // LoadQuoteFile returns the serialized quote, or null when the file gives nothing. Null
        // leaves oQD unchanged except for the flag cleared below.
        string serialization                       = LoadQuoteFile(FileNameAndPath);
        if (serialization != null)                                        
        {                                                                 
          oQD.LoadSerialization(serialization);                           
          bRet                                     = true;                
        }                                                                 
                                                                          
        oQD.SetLoadedLineItemMasters(false);                              
        return bRet;                                                      
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Looks up the quote ID by number, then loads the full quote. If several rows match, the last
    /// one read wins. Returns false when none match. A null number is searched as "".
    /// </summary>
    public bool LoadQuote(ref clsQuotation oQD, String QuoteNumber)       
    {                                                                     
      lock (m_oLockObject)                                                
      {                                                                   
        string sqlstr;                                                    
        DbDataReader dataread;                                            
        bool bRet                                  = false;               
        DbConnection pplusConn                     = GetDBConnection();   
                                                                          
        // The quote number is bound as @QuoteNumber rather than written into the SQL text.
        sqlstr                                     = "Select QuoteID from Quotes where QuoteNumber = @QuoteNumber";
        DbCommand command                          = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
        command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, "@QuoteNumber", QuoteNumber ?? ""));
        command.CommandType                        = System.Data.CommandType.Text;
        // Every matching row is read, and each one overwrites QuotationID.
        dataread                                   = command.ExecuteReader();
        while (dataread.Read())                                           
        {                                                                 
          if (dataread["QuoteID"] != System.DBNull.Value)                 
          {                                                               
            // Index 0 is QuoteID, because it is the only column selected. The NULL check by name
            // and the read by index therefore refer to the same column.
            oQD.QuotationID                        = (Guid)dataread[0];   
            bRet                                   = true;                
          }                                                               
        }                                                                 
        dataread.Close();                                                 
                                                                          
        // The full load runs only after the reader is closed, because it uses its own connections.
        if (bRet)                                                         
        {                                                                 
          // The nested LoadQuote takes m_oLockObject again. This works because a C# lock can be
          // re-entered by the thread that already holds it.
          bRet                                     = LoadQuote(ref oQD);  
        }                                                                 
        // The lookup connection stays open during the full load and is closed only afterwards.
        CloseDBConnection(pplusConn);                                     
        return bRet;                                                      
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Loads drawings for every line item and every nested line item. The file list and base folder
    /// are found once and shared. A null quote does nothing.
    /// </summary>
    public void LoadDrawings(clsQuotation Quote)                          
    {                                                                     
      if (Quote == null)                                                  
        return;                                                           
      string Basedir                             = "";                  
      // The possible drawing file names and the base folder are found once for the quote. Basedir
      // comes back through the out parameter.
      List<string> DrawingFileNames              = GetPossibleDrawingFileNames(Quote.QuotationID, false, out Basedir);
      foreach (clsLineItemMaster oMaster in Quote.LineItemMasters)        
      {                                                                   
        // Only top-level masters are passed here. Nested lines are reached through the recursion
        // in LoadDrawingsForLIM.
        LoadDrawingsForLIM(oMaster, DrawingFileNames, Basedir);           
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// Depth-first: the master's own drawings are loaded before those of its sub-lines.
    /// </summary>
    private void LoadDrawingsForLIM(clsLineItemMaster oMaster, List<string> DrawingFileNames, string DrawingBaseDirectory)
    {                                                                     
      LoadDrawings(oMaster, DrawingFileNames, DrawingBaseDirectory);      
      // The recursion stops at masters whose LineItemMasters list is empty. Its depth equals the
      // nesting depth of the lines.
      foreach (clsLineItemMaster oLIM in oMaster.LineItemMasters)         
      {                                                                   
        LoadDrawingsForLIM(oLIM, DrawingFileNames, DrawingBaseDirectory); 
      }                                                                   
    }                                                                     
                                                                          
    /// <summary>
    /// The file-not-found result is discarded here. Use the overload with the ref flag to see it.
    /// </summary>
    public bool LoadQuote(ref clsQuotation oQD, bool LoadLines, bool LoadUnitConfigurationsForAllLines)
    {                                                                     
      bool fileNotFound = false;                                          
      // Uses the default of no attachment data and throws away the fileNotFound flag.
      return LoadQuote(ref oQD, LoadLines, LoadUnitConfigurationsForAllLines, ref fileNotFound);
    }                                                                     
                                                                          
    public bool LoadQuote(ref clsQuotation oQD, bool LoadLines, bool LoadUnitConfigurationsForAllLines, ref bool fileNotFound)
    {                                                                     
      // Attachment data is not loaded. Only dirty attachments are filled, as in the main loader.
      return LoadQuote(ref oQD, LoadLines, LoadUnitConfigurationsForAllLines, false, ref fileNotFound);
    }                                                                     
                                                                          
    public bool LoadQuote(ref clsQuotation oQD, bool LoadLines, bool LoadUnitConfigurationsForAllLines, bool LoadAttachmentData)
    {                                                                     
      bool fileNotFound = false;                                          
      // Same as the overload above, but with the caller's attachment choice. The fileNotFound flag
      // is discarded.
      return LoadQuote(ref oQD, LoadLines, LoadUnitConfigurationsForAllLines, LoadAttachmentData, ref fileNotFound);
    }                                                                     
                                                                          
    /// <summary>
    /// Main quote loader. The other LoadQuote overloads call this one with defaults: lines loaded,
    /// no unit configurations for all lines, no attachment data. Returns false and skips every step
    /// below when the quote file yields nothing.
    /// </summary>
    public bool LoadQuote(ref clsQuotation oQD, bool LoadLines, bool LoadUnitConfigurationsForAllLines, bool LoadAttachmentData, ref bool fileNotFound)
    {                                                                     
      lock (m_oLockObject)                                                
      {                                                                   
        bool bRet                                  = false;               
                                                                          
        // The quote object, LoadLines and the unit-configuration flag are passed to LoadQuoteFile,
        // which also sets fileNotFound. Everything below this line depends on its result.
        string serialization                       = LoadQuoteFile(oQD.QuotationID, ref oQD, LoadLines, LoadUnitConfigurationsForAllLines, ref fileNotFound);
        if (serialization != null)                                        
        {                                                                 
          // The serialization is applied first, because the attachments and project info read
          // below come from it.
          oQD.LoadSerialization(serialization);                           
          // The links are read from QuotesToQuotes after the serialization is applied. These
          // database values are therefore what ParentQuotes and ChildQuotes end up holding.
          oQD.ParentQuotes                         = LoadParentQuotes(oQD.QuotationID);
          oQD.ChildQuotes                          = LoadChildQuotes(oQD.QuotationID);
                                                                          
          // Load the attachment data independently if the caller doesn't                                                                          
          // want to load it immediately.                                 
          foreach (QuoteAttachmentBase attachment in oQD.QuoteAttachments)
          {                                                               
            // Dirty attachments are always filled, even when attachment data was not requested.
            if (LoadAttachmentData || attachment.Dirty)                   
            {                                                             
              // Each qualifying attachment is filled one at a time, after the serialization has
              // created the attachment list.
              FillQuoteAttachmentData(attachment);                        
            }                                                             
          }                                                               
                                                                          
          // load the project values from the project file                
          ProjectData project                      = oQD.ProjectInfo;   
          // attempt to fix missing project ids                           
          if (project.ProjectID == -1 && !String.IsNullOrEmpty(project.ProjectName))
          {                                                               
            // Example: ProjectID -1 with the name "Alpha" asks GetProjectID for "Alpha" with the
            // opportunity ID. A result of 42 is copied to oQD.ProjectID. A result of -1 leaves
            // oQD.ProjectID as it was.
            project.ProjectID                      = GetProjectID(project.ProjectName, project.OpportunityID);
            if (project.ProjectID > -1)                                   
            {                                                             
              oQD.ProjectID                        = project.ProjectID; 
            }                                                             
          }                                                               
          // A negative ProjectID skips the file load entirely.
          if (oQD.ProjectID < 0 || !LoadProjectFile(oQD.ProjectID, ref project))
          {                                                               
            if (!m_oAppConfig.ProjectLevelDataForOpportunities)           
            {                                                             
              // The project here is still the same object as oQD.ProjectInfo, because a failed
              // load leaves it unchanged. The name set here therefore survives the assignment
              // below.
              oQD.ProjectInfo.ProjectName          = oQD.ProjectName;     
            }                                                             
          }                                                               
          // After a successful file load, this swaps in the ProjectData read from the file.
          // Otherwise it assigns back the same object.
          oQD.ProjectInfo                          = project;           
                                                                          
          if(m_oAppConfig.ShowPromotionalCustomerPricing)                 
          {                                                               
              // Customer price items are loaded only when the configuration flag is on, and they
              // are keyed by the client ID and the quote ID.
              oQD.CustomerPriceItems               = GetQuoteCustomerPriceItems(oQD.ClientID, oQD.QuotationID);
          }                                                               
          // Success means only that the quote file was read. The project, link and price steps
          // above do not change the result.
          bRet                                     = true;                
        }                                                                 
                                                                          
        // Cleared on every exit, including when the quote file was not found.
        oQD.SetLoadedLineItemMasters(false);                              
        return bRet;                                                      
      }                                                                   
    }                                                                     
                                                                          
    public bool LoadQuote(ref clsQuotation oQD, bool LoadLines)           
    {                                                                     
      // Unit configurations for all lines and attachment data default to off.
      return LoadQuote(ref oQD, LoadLines, false);                        
    }                                                                     
                                                                          
    public bool LoadQuoteWithoutLineInformation(ref clsQuotation oQD)     
    {                                                                     
      // Same as LoadQuote(ref oQD, false), which loads the quote without its lines.
      return LoadQuote(ref oQD, false);                                   
    }                                                                     
                                                                          
    public bool LoadQuote(ref clsQuotation oQD)                           
    {                                                                     
      // The default load: lines on, unit configurations for all lines off, attachment data off.
      return LoadQuote(ref oQD, true);                                    
    }                                                                     
                                                                          
    /// <summary>                                                         
    /// load the requested Project                                        
    /// </summary>                                                        
    public bool LoadProjectFile(int projectID, ref ProjectData project)  
    {                                                                     
      // A new object is filled, and the caller's project is replaced only after a non-empty
      // serialization has been loaded.
      ProjectData projectData = new ProjectData();                        
      bool ret                    = false;                                
      string projectFile          = string.Empty;                         
                                                                          
      string saveDir          = "Projects\\";                             
      // profileFileName holds a folder root, not a file name. The file path is built from it
      // below.
      string profileFileName      = this.msSavePath;                      
      // Example: projectID 42 looks for msSavePath + "Projects\\42", a file with no extension
      // named by the plain number.
      if(System.IO.Directory.Exists(profileFileName + saveDir) && System.IO.File.Exists(profileFileName + saveDir + projectID.ToString()))
      {                                                                   
        projectFile = profileFileName + saveDir + projectID.ToString();   
      }                                                                   
      // The cache directory is tried only when the save path has no file for this ID and a cache
      // directory is set.
      if(string.IsNullOrEmpty(projectFile) && !string.IsNullOrEmpty(this.m_oCacheOptions.CacheDirectory))
      {                                                                   
        profileFileName = this.m_oCacheOptions.CacheDirectory;            
        if(System.IO.Directory.Exists(profileFileName + saveDir) && System.IO.File.Exists(profileFileName + saveDir + projectID.ToString()))
        {                                                                 
          projectFile = profileFileName + saveDir + projectID.ToString(); 
        }                                                                 
      }                                                                   
      if(!string.IsNullOrEmpty(projectFile))                              
      {                                                                   
        // Project files are zipped with the class password and must be unzipped with it.
        string serialization                     = Zip.UnZipData(System.IO.File.ReadAllBytes(projectFile), cPassword);
        // An empty result from UnZipData returns false and leaves project unchanged.
        if (!string.IsNullOrEmpty(serialization))                         
        {                                                                 
          projectData.LoadSerialization(serialization);                   
          ret = true;                                                     
          project = projectData;                                          
        }                                                                 
      }                                                                   
      // False when neither folder has the file or its content is empty.
      return ret;                                                         
    }                                                                     
                                                                          
    /// <summary>
    /// Returns the links where this quote is the child, which lists its parents. The ID columns
    /// must be non-null, because they are cast directly.
    /// </summary>
    public QuoteRelationShipList LoadParentQuotes(Guid QuoteID)           
    {                                                                     
      string sqlstr;                                                      
      DbDataReader dataread;                                              
      QuoteRelationShipList QuoteReationShips;                            
      QuoteRelationShip oShip;                                            
      DbConnection pplusConn                     = GetDBConnection();     
                                                                          
      QuoteReationShips                          = new QuoteRelationShipList();
      // Selects the rows where this quote is the child. Each row's ParentQuoteID names one parent.
      sqlstr = "Select * from QuotesToQuotes where ChildQuoteID = "
               + SQLHelper.GetGuidSyntax(m_eBraberenDBType, QuoteID);  
      DbCommand command                          = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
      command.CommandType                        = System.Data.CommandType.Text;
      dataread                                   = command.ExecuteReader();
      while (dataread.Read())                                             
      {                                                                   
        oShip                                    = new QuoteRelationShip();
        // The reader indexer throws if a column is missing, and these casts throw on NULL, because
        // they are not checked the way the optional columns below are.
        oShip.ChildID                            = (Guid)dataread["ChildQuoteID"];
        oShip.ParentID                           = (Guid)dataread["ParentQuoteID"];
        if (dataread["comment"] != System.DBNull.Value)                   
        {                                                                 
          oShip.Comment                          = (String)dataread["comment"];
        }                                                                 
        if (dataread["Parentquotenumber"] != System.DBNull.Value)         
        {                                                                 
          oShip.ParentQuoteNumber                = (String)dataread["Parentquotenumber"];
        }                                                                 
        if (dataread["Childquotenumber"] != System.DBNull.Value)          
        {                                                                 
          oShip.ChildQuoteNumber                 = (String)dataread["Childquotenumber"];
        }                                                                 
        if (dataread["ChildType"] != System.DBNull.Value)                 
        {                                                                 
          // ChildType is converted to an int and cast to the enum. A C# enum cast accepts any
          // number, so a stored value with no matching member is kept as that number.
          oShip.ChildType                        = (ChildQuoteTypes)Convert.ToInt32(dataread["ChildType"]);
        }                                                                 
        QuoteReationShips.Add(oShip);                                     
      }                                                                   
      dataread.Close();                                                   
                                                                          
      // The connection is closed directly, after the reader.
      pplusConn.Close();                                                  
      // An empty list, not null, when the quote has no parents.
      return QuoteReationShips;                                           
    }                                                                     
                                                                          
    /// <summary>
    /// Returns the links where this quote is the parent, which lists its children. Each row is read
    /// the same way as in LoadParentQuotes.
    /// </summary>
    public QuoteRelationShipList LoadChildQuotes(Guid QuoteID)            
    {                                                                     
      string sqlstr;                                                      
      DbDataReader dataread;                                              
      QuoteRelationShipList QuoteReationShips;                            
      QuoteRelationShip oShip;                                            
      DbConnection pplusConn                     = GetDBConnection();     
                                                                          
      QuoteReationShips                          = new QuoteRelationShipList();
      // Selects the rows where this quote is the parent. Each row's ChildQuoteID names one child.
      sqlstr = "Select * from QuotesToQuotes where ParentQuoteID = "
               + SQLHelper.GetGuidSyntax(m_eBraberenDBType, QuoteID);  
      DbCommand command                          = DBFactory.GetCommand(m_eBraberenDBType, sqlstr, pplusConn);
      command.CommandType                        = System.Data.CommandType.Text;
      dataread                                   = command.ExecuteReader();
      while (dataread.Read())                                             
      {                                                                   
        oShip                                    = new QuoteRelationShip();
        // Both IDs are cast directly, so a NULL in either column throws here as well.
        oShip.ChildID                            = (Guid)dataread["ChildQuoteID"];
        oShip.ParentID                           = (Guid)dataread["ParentQuoteID"];
        if (dataread["comment"] != System.DBNull.Value)                   
        {                                                                 
          oShip.Comment                          = (String)dataread["comment"];
        }                                                                 
        if (dataread["Parentquotenumber"] != System.DBNull.Value)         
        {                                                                 
          oShip.ParentQuoteNumber                = (String)dataread["Parentquotenumber"];
        }                                                                 
        if (dataread["Childquotenumber"] != System.DBNull.Value)          
        {                                                                 
          oShip.ChildQuoteNumber                 = (String)dataread["Childquotenumber"];
        }                                                                 
        if (dataread["ChildType"] != System.DBNull.Value)                 
        {                                                                 
          // The same int-to-enum conversion as in LoadParentQuotes, so unknown numbers pass
          // through unchanged.
          oShip.ChildType                        = (ChildQuoteTypes)Convert.ToInt32(dataread["ChildType"]);
        }                                                                 
        QuoteReationShips.Add(oShip);                                     
      }                                                                   
      dataread.Close();                                                   
                                                                          
      pplusConn.Close();                                                  
      // An empty list, not null, when the quote has no children.
      return QuoteReationShips;                                           
    }                                                                     
                                                                          
    #endregion                                                            
                                                                          
  }                                                                       
}                                                                         
