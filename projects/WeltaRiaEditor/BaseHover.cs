/*
 * Compares edited hover texts against the saved ones, keyed by ID, and sorts them into new,
 * modified and cleared lists. BaseHover leaves its tables and question level to subclasses and
 * reads the answers table from the level. The five-output overload does the sorting, and the
 * four-output overload calls it and joins new then modified into one list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class HoverEntity<T>
        where T : struct
    {
        public T ID { get; private set; }
        public string Text { get; private set; }

        public HoverEntity(T id, string text)
        {
            this.ID = id;
            this.Text = text;
        }
    }

    public abstract class BaseHover
    {
        public string AnswersTable { get { return this.Level.TableAnswer; } }

        public abstract QuestionLevel Level { get; }
        public virtual bool IsEnabled { get { return true; } }
        public abstract string Table { get; }
        public abstract string TranslationTable { get; }
        public abstract bool IsAnswerTableIDUniqueIdentifier { get; }

        public void FilterDataThatActuallyChanged<T>(IEnumerable<HoverEntity<T>> dirtyData, IEnumerable<HoverEntity<T>> originalDataCollection, out List<HoverEntity<T>> newOrModifiedData, out List<HoverEntity<T>> cleanedupData)
            where T : struct
        {
            List<HoverEntity<T>> newData;
            List<HoverEntity<T>> modifiedData;
            this.FilterDataThatActuallyChanged<T>(dirtyData, originalDataCollection, out newData, out modifiedData, out cleanedupData);

            newOrModifiedData = newData.Concat(modifiedData).ToList();
        }

        public void FilterDataThatActuallyChanged<T>(IEnumerable<HoverEntity<T>> dirtyData, IEnumerable<HoverEntity<T>> originalDataCollection, out List<HoverEntity<T>> newData, out List<HoverEntity<T>> modifiedData, out List<HoverEntity<T>> cleanedupData)
            where T : struct
        {
            newData = new List<HoverEntity<T>>();
            modifiedData = new List<HoverEntity<T>>();
            cleanedupData = new List<HoverEntity<T>>();
            foreach (var dirtyCellHoverText in dirtyData)
            {
                // Finds the saved entry by a linear scan and takes the first match if IDs repeat,
                // so the cost grows as dirty count times original count.
                HoverEntity<T> originalData = originalDataCollection.FirstOrDefault(data => data.ID.Equals(dirtyCellHoverText.ID));

                // Null or blank text with no saved entry is dropped and lands in no list.
                if(originalData == null && ((dirtyCellHoverText.Text != null) && (dirtyCellHoverText.Text.Trim().Length > 0)))
                {
                    newData.Add(dirtyCellHoverText);
                }

                if(originalData != null)
                {
                    if (dirtyCellHoverText.Text == null || dirtyCellHoverText.Text.Trim().Length == 0)
                    {
                        cleanedupData.Add(dirtyCellHoverText);
                    }
                }

                // Only the dirty text is trimmed before comparing, so saved "A" and edited " A "
                // count as unchanged, while edited "B" counts as modified. Whitespace-only text
                // for a saved ID trims to empty, so it lands in cleanedupData and also here unless
                // the saved text is itself empty.
                if((originalData != null) && ((dirtyCellHoverText.Text != null) && (dirtyCellHoverText.Text.Trim() != originalData.Text)) )
                {
                    modifiedData.Add(dirtyCellHoverText);
                }
            }
        }
    }
}
