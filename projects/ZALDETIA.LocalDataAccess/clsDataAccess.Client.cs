using System;
using System.Data.Common;
using System.IO;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Security;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The local data members the quoting client's main window (Form1) uses.</summary>
    public partial class clsDataAccess
    {
        /// <summary>
        /// Marks the local quote deleted (status eDeleted, as the server's DeleteQuote does) and
        /// records the change for the upload; false when the quote is not here.
        /// </summary>
        public bool DeleteQuote(Guid QuoteID)
        {
            clsQuotation quote = new clsQuotation { QuotationID = QuoteID };
            if (!LoadQuote(ref quote, false))
                return false;
            quote.Status = QuoteStatus.eDeleted;
            EditQuote(quote, false);
            UpdateQuoteDirtyBit(QuoteID, LocalQuoteDirtyBit.Changed);
            return true;
        }

        /// <summary>
        /// Gives the local database a new password and keeps it in the key file beside it
        /// (PKInfo.dat, which the connections read); an empty password removes the key file.
        /// </summary>
        public void SetLocalDBPassword(string Password)
        {
            string sKeyFile = Path.GetDirectoryName(m_sDatabasePath) + "\\PKInfo.dat";
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                {
                    ((System.Data.SQLite.SQLiteConnection)connection).ChangePassword(Password);
                }
                if (string.IsNullOrEmpty(Password))
                    File.Delete(sKeyFile);
                else
                    new Encryption(XOREncryptorDecryptor.EncryptDecrypt(System.Text.Encoding.UTF8.GetString(DBSecurity.m_btPKDatKey))).Encrypt(Password, sKeyFile);
            }
        }
    }
}
