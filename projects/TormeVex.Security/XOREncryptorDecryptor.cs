// Stand-in: the routine that un-hides the product's own obfuscated keys is not rebuilt (no decoder
// of hidden strings is written); the text passes through unchanged.
namespace TormeVex.Security
{
    public static class XOREncryptorDecryptor
    {
        public static string EncryptDecrypt(string text)
        {
            return text;
        }
    }
}
