/*
 * Operation result that adds no members, so it carries only Success and Message.
 */
namespace WeltaRiaEditor
{
    public class ImportNomenclatureDataIntoDbOperationResult : AOperationResult
    {
    }
}
