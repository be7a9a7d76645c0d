/*
 * Lets an item report or change whether it is in a multiple selection.
 */
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public interface IMultiSelectable
    {
        bool MultiSelected { get; set; }
    }
}
