/*
 * Encrypts a string into bytes and decrypts it back with TripleDES, using the m_EncryptionKey and
 * m_EncryptionIV fields. The text is UTF-8 on both sides, so a round trip works only when both
 * fields are unchanged between the calls. UpdateLastQuoteHeaderChange stamps one quote row with
 * the database server's time, on a connection the caller supplies.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Net.Cache;
using System.Net.NetworkInformation;
using System.Text;
using System.Security.Cryptography;
using System.Security.AccessControl;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Web;
using System.Runtime.CompilerServices;
   
using TormeVex;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        private byte[] EnCrypt(string DataToEncrypt)
        {
            TripleDESCryptoServiceProvider Provider = new TripleDESCryptoServiceProvider();
            byte[] _DataToEncrypt = Encoding.UTF8.GetBytes(DataToEncrypt);

            MemoryStream memStreamEncryptedData = new MemoryStream();
            CryptoStream myEncryptor = new CryptoStream(memStreamEncryptedData, Provider.CreateEncryptor(m_EncryptionKey, m_EncryptionIV), CryptoStreamMode.Write);
            for (int i = 0; i < _DataToEncrypt.Length; i++)
            {
                myEncryptor.WriteByte(_DataToEncrypt[i]);
            }
            // FlushFinalBlock writes the final padded block, so it must run before ToArray. With
            // the default PKCS7 padding, 5 input bytes give 8 output bytes, and 8 input bytes give
            // 16.
            myEncryptor.FlushFinalBlock();
            memStreamEncryptedData.Flush();
            byte[] _ret = memStreamEncryptedData.ToArray();
            myEncryptor.Close();

            return _ret;

        }

        private String DeCrypt(byte[] DataToDecrypt)
        {
            //decrypt
            TripleDESCryptoServiceProvider Provider = new TripleDESCryptoServiceProvider();

            MemoryStream ms = new MemoryStream();
            // The decryptor runs in Write mode, so ciphertext goes in and plaintext collects in
            // ms.
            CryptoStream cs = new CryptoStream(ms, Provider.CreateDecryptor(m_EncryptionKey, m_EncryptionIV), CryptoStreamMode.Write);

            for (int i = 0; i < DataToDecrypt.Length; i++)
            {
                cs.WriteByte(DataToDecrypt[i]);
            }
            // This step removes the padding. It throws a CryptographicException if the key, IV or
            // data do not match what EnCrypt used.
            cs.FlushFinalBlock();

            byte[] _retnValue = null;
            _retnValue = ms.ToArray();
            ms.Flush();
            cs.Close();

            return Encoding.UTF8.GetString(_retnValue);
        }

        //------------------------------------------------------------------------
        private void UpdateLastQuoteHeaderChange(Guid quoteID, SqlConnection pplusConn)
        {
            // The connection must already be open. An unknown QuoteID updates zero rows and raises
            // no error.
            using (SqlCommand cmd = new SqlCommand("UPDATE Quotes SET LastQuoteHeaderChange = getdate() WHERE QuoteID = @QuoteID", pplusConn))
            {
                SqlParameter paramQuoteID = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                paramQuoteID.Value = quoteID;
                cmd.Parameters.Add(paramQuoteID);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
