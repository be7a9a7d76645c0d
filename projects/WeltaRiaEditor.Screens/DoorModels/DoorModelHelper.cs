/*
 * Static helpers that build door models and reconcile a model's chosen presets with a newly loaded
 * hierarchy of available presets. UpdatePresets groups the chosen presets by common question and
 * matches each group to an available preset and its breakouts. It rebuilds the caller's list in
 * place and reports which questions vanished, changed answer or changed breakouts. Flatten and
 * AssignSortOrder turn the hierarchy into a numbered flat list, and AddNewRange appends size
 * ranges to a single preset.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor.DoorModels
{
    public static class DoorModelHelper
    {
        public static DoorModel ConstructNewBlankModel()
        {
            var model = new DoorModel
            {
                Presets = new DoorModelPresetList(),
            };
            return model;
        }

        public static DoorModel ConstructNewCopyOfModel(DoorModel original)
        {
            var model = ConstructNewBlankModel();
            // Only the preset list is carried over, through DeepClone, and a null list on the
            // original leaves the blank model's empty list.
            if (original.Presets != null) model.Presets = original.Presets.DeepClone();
            return model;
        }

        public static string GetPresetQuestionGroup(Preset preset)
        {
            string definedAt = preset.QuestionGroupBackendName;
            // The level overrides the backend group name, and any level not listed keeps that
            // backend name.
            switch (preset.Level)
            {
                case PresetQuestionLevels.DOOR_SPECIFIC_QUESTIONS:
                    definedAt = Strings.DimensionsGroupName;
                    break;
                case PresetQuestionLevels.GRILLE_SPECIFIC_QUESTIONS:
                case PresetQuestionLevels.GRILLE_OPTION_SPECIFIC_QUESTIONS:
                case PresetQuestionLevels.GRILLE_OPTION_QUESTIONS:
                    definedAt = Strings.GrillesGroupName;
                    break;
            }
            return definedAt;
        }

        public static string GetPresetQuestion(Preset preset)
        {
            string definedAt = preset.QuestionBackendName;
            // Only the two grille option levels get fixed labels, while GRILLE_SPECIFIC_QUESTIONS
            // keeps its backend name.
            switch (preset.Level)
            {
                case PresetQuestionLevels.GRILLE_OPTION_QUESTIONS:
                    definedAt = Strings.GrilleTypeQuestionName;
                    break;
                case PresetQuestionLevels.GRILLE_OPTION_SPECIFIC_QUESTIONS:
                    definedAt = Strings.GrillePatternQuestionName;
                    break;
            }
            return definedAt;
        }

        /// <summary>
        /// Flattening goes one level deep, with each parent placed before its own breakouts; for
        /// example [A(a1,a2), B] becomes [A, a1, a2, B].
        /// </summary>
        public static List<AvailablePreset> Flatten(List<AvailablePreset> commonQuestions)
        {
            var allPresets = new List<AvailablePreset>();
            foreach (var presetWithBreakouts in commonQuestions)
            {
                allPresets.Add(presetWithBreakouts);
                foreach (var subPreset in presetWithBreakouts.Breakouts) allPresets.Add(subPreset);
            }
            return allPresets;
        }

        public static void AssignSortOrder(IEnumerable<Preset> flatList)
        {
            // Numbers start at 1 and follow enumeration order, so the list's order decides each
            // preset's SortOrder.
            int sortorder = 1;
            foreach (var preset in flatList) preset.SortOrder = sortorder++;
        }

        public static UpdatePresetsResults UpdatePresets(List<AvailablePreset> availablePresetHierarchy, List<DoorModelPreset> chosenPresets)
        {
            var results = new UpdatePresetsResults();
            // ---- compile list of new presets including selections for breakouts and all needed calculations presets
            var chosenPresetsNotSorted = new List<DoorModelPreset>(chosenPresets);
            var updatedChosenPresets = new List<DoorModelPreset>();
            // Each pass removes at least the first remaining preset, so the loop ends, and groups
            // come out in order of their first appearance.
            while (chosenPresetsNotSorted.Count != 0)
            {
                var chosenPreset = chosenPresetsNotSorted[0];
                // 1.) already existing chosen presets
                var existingQuestionPresets = new List<DoorModelPreset>();
                // Going backwards means RemoveAt never shifts an index not yet visited, and index
                // 0 is skipped because it is the group's anchor.
                for (int i = chosenPresetsNotSorted.Count - 1; i >= 1; i--) // work from the end of the list to the beginning
                {
                    if (chosenPreset.SameCommonQuestion(chosenPresetsNotSorted[i]))
                    {
                        existingQuestionPresets.Add(chosenPresetsNotSorted[i]);
                        chosenPresetsNotSorted.RemoveAt(i);
                    }
                }

                existingQuestionPresets.Add(chosenPreset); // add the first one as the loop above skips it
                chosenPresetsNotSorted.RemoveAt(0); // remove the first one we added from the real list

                // Matches were collected last to first, with the anchor appended at the end, so
                // reversing restores list order; for [A, x, A2, A3] the group becomes [A, A2, A3].
                existingQuestionPresets.Reverse();
                // ---- strip leading breakout indicators off any target itself (i.e. it is breaking out between it and others)
                var getsUpdated = existingQuestionPresets.Exists(x => x.IsCommonQuestion);
                // When a common-question entry shares its group with others, only the first such
                // entry is kept and every other entry is reported as a breakout change, which
                // leaves a group of one.
                if (getsUpdated && existingQuestionPresets.Count != 1)
                {
                    var newExistingList = new List<DoorModelPreset>();
                    foreach (var existingQuestionPreset in existingQuestionPresets)
                    {
                        if (existingQuestionPreset.IsCommonQuestion && newExistingList.Count == 0) newExistingList.Add(existingQuestionPreset);
                        else results.BreakoutsAdjusted.Add(existingQuestionPreset);
                    }
                    existingQuestionPresets = newExistingList;
                }
                // ---- end stripping
                var suggestedBreakouts = availablePresetHierarchy.Find(x => x.SameCommonQuestion(chosenPreset));
                // With no matching available question, the whole group is reported and left out of
                // the rebuilt list.
                if (suggestedBreakouts == null)
                {
                    results.QuestionNoLongerExists.AddRange(existingQuestionPresets);
                }
                else
                {
                    // Visible, unlocked breakouts are preferred, and the full breakout list is
                    // used only when none of them qualify.
                    var freshBreakouts = suggestedBreakouts.Breakouts.Where(x => x.Visible && !x.Locked).ToList();
                    // if none of the breakouts are visible, just substitute the list in full (i.e. they are hidden for a reason)
                    if (freshBreakouts.Count == 0) freshBreakouts.AddRange(suggestedBreakouts.Breakouts);

                    // The group is now a single common-question entry, which is replaced by fresh
                    // breakouts if the available answers differ and otherwise merged with the new
                    // answer and sort order.
                    if (getsUpdated)
                    {
                        if (suggestedBreakouts.AnswersDiffer)
                        {
                            results.BreakoutsAdjusted.AddRange(existingQuestionPresets);
                            foreach (var suggestedBreakout in freshBreakouts)
                            {
                                updatedChosenPresets.Add(new DoorModelPreset(suggestedBreakout));
                            }
                        }
                        else
                        {
                            if (suggestedBreakouts.AnswerValue != existingQuestionPresets[0].AnswerValue) results.AnswersAdjusted.AddRange(existingQuestionPresets);
                            updatedChosenPresets.Add(MergePresetInformation(existingQuestionPresets[0], suggestedBreakouts));
                        }
                    }
                    else // this is new and needs breakouts unless none of the breakouts have a different answer and none of them is already chosen
                        if (suggestedBreakouts.AnswersDiffer)
                        {
                            foreach (var suggestedBreakout in freshBreakouts)
                            {
                                // Each fresh breakout reuses an existing instance of the same
                                // question if there is one, and a used instance is removed so the
                                // remaining entries can be reported afterwards.
                                int index = existingQuestionPresets.FindIndex(x => suggestedBreakout.SameQuestionInstance(x));
                                if (index < 0)
                                {
                                    // The anchor is added once for each unmatched breakout, and
                                    // the distinct pass below removes those repeats.
                                    results.BreakoutsAdjusted.Add(chosenPreset);
                                    updatedChosenPresets.Add(new DoorModelPreset(suggestedBreakout));
                                }
                                else
                                {
                                    var existingQuestionPreset = existingQuestionPresets[index];
                                    if (existingQuestionPreset.AnswerValue != suggestedBreakout.AnswerValue) results.AnswersAdjusted.Add(existingQuestionPreset);
                                    existingQuestionPresets.RemoveAt(index);
                                    updatedChosenPresets.Add(MergePresetInformation(existingQuestionPreset, suggestedBreakout));
                                }
                            }
                            results.BreakoutsAdjusted.AddRange(existingQuestionPresets);
                        }
                        else // leaf element within a new group, breakouts (since wiped out) do not have different answers of their own
                        {
                            // All breakouts now share one answer, so the group collapses into a
                            // single preset built from the common question.
                            results.BreakoutsAdjusted.AddRange(existingQuestionPresets);
                            updatedChosenPresets.Add(new DoorModelPreset(suggestedBreakouts));
                        }
                }
            }
            // ---- make list distinct (in case multiple updates possible, which might be true in general, because we are flattening a two level structure)
            foreach (var list in new[] { results.QuestionNoLongerExists, results.AnswersAdjusted, results.BreakoutsAdjusted })
            {
                foreach (var item in list)
                {
                    if (!results.DistinctChangedQuestions.Exists(x => x.SameCommonQuestion(item))) results.DistinctChangedQuestions.Add(item);
                }
            }
            // The sort uses the SortOrder each kept item already carries, which for reported old
            // presets is their previous order.
            results.DistinctChangedQuestions.Sort((x, y) => x.SortOrder.CompareTo(y.SortOrder));

            // The caller's list is replaced in place, so any reference to it sees the reconciled
            // presets.
            chosenPresets.Clear();
            chosenPresets.AddRange(updatedChosenPresets);
            // ---- done
            return results;
        }

        private static DoorModelPreset MergePresetInformation(DoorModelPreset original, AvailablePreset updated)
        {
            // The copy constructor keeps the original's other settings, and only the answer and
            // sort order come from the available preset.
            return new DoorModelPreset(original)
            {
                AnswerValue = updated.AnswerValue,
                SortOrder = updated.SortOrder,
            };
        }

        public static DoorModelPresetRange AddNewRange(DoorModelPreset preset)
        {
            // A null range list is created on demand, so a preset with no ranges can take its
            // first one.
            if (preset.SizeRanges == null) preset.SizeRanges = new DoorModelPresetRangeList();
            DoorModelPresetRange result;
            // The first range uses a fixed answer equal to the preset's current answer on door
            // height, with bounds 0 to 0 and only the upper bound inclusive.
            if (preset.SizeRanges.Count == 0)
                result = new DoorModelPresetRange
                {
                    AnswerCalculation = DoorModelAnswerCalculations.FIXED,
                    AnswerFixedValue = preset.AnswerValue,
                    Dimension = DoorModelDimensions.DOOR_HEIGHT,
                    IncludeLowerBound = false,
                    IncludeUpperBound = true,
                    LowerBound = 0,
                    UpperBound = 0,
                };
            else
            {
                // Later ranges copy the last range and start at its upper bound; after a last
                // range of 0 to 2000 the new one is 2000 to 2000 until it is edited.
                result = new DoorModelPresetRange(preset.SizeRanges[preset.SizeRanges.Count - 1]);
                result.LowerBound = result.UpperBound;
            }
            preset.SizeRanges.Add(result);
            return result;
        }
    }
}
