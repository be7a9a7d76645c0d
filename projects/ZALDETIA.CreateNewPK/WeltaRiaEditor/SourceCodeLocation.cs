/*
 * Declares whether source code is taken from a file or the database.
 */
namespace WeltaRiaEditor
{
    public enum SourceCodeLocation { FromFile, FromDB };
}
