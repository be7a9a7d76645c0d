/*
 * Records configurator session actions as compact binary entries, and serializes session timing
 * statistics and several Guid-keyed collections. RecordedChange is built only through its static
 * factories, which turn live objects (questions, answers, units, mulling sites) into positions
 * within the lists passed in and set DisallowRestore when an object cannot be found there. Every
 * class or serializer here writes a short version number first and reads fields back in exactly
 * the order written, rejecting any stored version newer than its own constant. RecordedChange also
 * reads its later fields only when the stored version is high enough. The static collection
 * serializers write a null collection as a count of -1, so null and empty stay distinct after
 * loading.
 */
using System;
using System.Collections.Generic;
using WeltaRia.WebCommon;
using System.Globalization;

namespace WeltaRia.BusinessLogic.SavedState
{
    /// <summary>
    /// One recorded user action, identified by Action, with only the properties that action needs
    /// filled in; the rest keep their defaults.
    /// </summary>
    public class RecordedChange : AWTSWebServicesCommonBinarySerialization
    {
        /// <summary>
        /// Load reads the product list selection only when the stored version is 2 or higher and
        /// the favorite id only when it is 3 or higher; appending another field needs a new value
        /// here and a matching version check in LoadBinarySerialization.
        /// </summary>
        protected const short _binarySerializeVersion = 3;

        /// <summary>
        /// Set to true by the factories or helpers when a target could not be located among the
        /// available items, which means the stored indexes would not point at the intended object;
        /// nothing in this class ever sets it back to false.
        /// </summary>
        public bool DisallowRestore { get; private set; }
        public RecordedActions Action { get; private set; }
        /// <summary>
        /// Position of the applied answer in the enumeration order of the answers offered; it stays
        /// 0 when no match is found, and in that case DisallowRestore is set.
        /// </summary>
        public int AnswerIndex { get; private set; }
        /// <summary>
        /// Holds several kinds of payload depending on Action: the typed text for a text answer, a
        /// Guid string for FinishAndCopy, and an invariant-culture number for ChangeQty.
        /// </summary>
        public string AnswerFreeText { get; private set; }
        /// <summary>
        /// QuestionText and AnswerText are not part of the binary form, so an entry rebuilt by
        /// LoadBinarySerialization has both null; they only feed the description built by
        /// LoadRecordedChangeInfo.
        /// </summary>
        public string QuestionText { get; set; }
        public string AnswerText { get; set; }
        /// <summary>
        /// Position of the question in the flattened order produced by
        /// QuestionSectionInformation.EnumerateQuestions; for a breakout question it is the
        /// position of the parent question.
        /// </summary>
        public int QuestionIndex { get; private set; }
        /// <summary>
        /// 0 means an ordinary question; otherwise it is DiffersBreakoutIndex + 1, so sub-question
        /// index 0 is stored as 1.
        /// </summary>
        public int QuestionDiffersBreakout { get; private set; }
        /// <summary>
        /// Nullable so that "no mode" can be recorded; it is stored as two flag bits rather than as
        /// a field.
        /// </summary>
        public bool? BreakoutMode { get; private set; }
        public int UnitIndex { get; private set; }
        /// <summary>
        /// Positions within the available mulling site list for mulling actions;
        /// FinishMullingSubsession stores its stacking point indexes here unmapped, and the
        /// property is null for actions that never set it.
        /// </summary>
        public int[] MullingSiteIndexes { get; private set; }
        public Int32 WindowSetId { get; private set; }
        public Int32 BrandId { get; private set; }
        /// <summary>
        /// Action-specific text payload, such as a bool's text, an enum's integer text, or the
        /// pipe-separated fields written by TryInitiateSessionFromWindowSetID.
        /// </summary>
        public String CustomChange { get; private set; }
        public ProductListSelectionParameters ProductListSelection { get; private set; }

        #region Favorites
        /// <summary>
        /// Written with a presence flag, so a null value loads back as null rather than as 0.
        /// </summary>
        public int? FavoriteId { get; set; }
        #endregion

        /// <summary>
        /// Writes the version, then the three flag bits, then the fields in a fixed order that
        /// LoadBinarySerialization must mirror exactly. The two optional items (product list
        /// selection and favorite id) are each preceded by a bool presence flag.
        /// </summary>
        override protected byte[] GetBinarySerialization(SerializationWriter writer, Boolean CalledFromParent)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            // The flag names and their order come from CreateFENMEROBitContainerCollection, and
            // load builds the same collection, so both sides agree on the bit layout.
            FENMEROBitContainerCollection containers = this.CreateFENMEROBitContainerCollection(version);

            containers["DisallowRestore"] = this.DisallowRestore;
            // A nullable bool takes two bits: null is written as false/false, true as true/true,
            // and false as true/false.
            containers["HasBreakoutMode"] = (this.BreakoutMode != null);
            containers["BreakoutMode"] = (this.BreakoutMode != null && this.BreakoutMode.Value);
            containers.GetBinarySerialization(writer);

            // The enum is stored as its Int32 value, so renumbering RecordedActions members would
            // change the meaning of entries already saved.
            writer.WriteOptimized((Int32)this.Action);
            writer.WriteOptimized(this.AnswerIndex);
            writer.WriteOptimized(this.AnswerFreeText);
            writer.WriteOptimized(this.QuestionIndex);
            writer.WriteOptimized(this.QuestionDiffersBreakout);
            writer.WriteOptimized(this.UnitIndex);
            writer.Write(this.MullingSiteIndexes);
            writer.WriteOptimized(this.WindowSetId);
            writer.WriteOptimized(this.BrandId);
            writer.WriteOptimized(this.CustomChange);
            // The nested selection writes its own serialization into this same writer after a true
            // flag, so load must read the flag before it creates the nested object.
            if (ProductListSelection != null)
            {
                writer.Write(true);
                this.ProductListSelection.GetBinarySerialization(writer);
            }
            else
            {
                writer.Write(false);
            }
            if (FavoriteId != null)
            {
                writer.Write(true);
                // The cast cannot throw here because this branch runs only when FavoriteId has a
                // value.
                writer.WriteOptimized((Int32)this.FavoriteId);
            }
            else
            {
                writer.Write(false);
            }
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Reads the fields back in the writer's order. Entries stored at version 1 carry no
        /// product list flag, and entries below version 3 carry no favorite flag, so those reads
        /// are skipped instead of consuming bytes that belong to whatever comes next in the stream.
        /// </summary>
        override protected void LoadBinarySerialization(SerializationReader reader, Boolean CalledFromParent)
        {
            short version = reader.ReadOptimizedInt16();
            // Older versions are accepted and handled by the version checks below; only versions
            // newer than this class understands are rejected.
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            FENMEROBitContainerCollection containers = this.CreateFENMEROBitContainerCollection(version);
            containers.LoadBinarySerialization(reader);
            this.DisallowRestore = containers["DisallowRestore"];
            // When HasBreakoutMode is false, BreakoutMode is left at its default null, so a
            // recorded null comes back as null.
            if (containers["HasBreakoutMode"])
            {
                this.BreakoutMode = containers["BreakoutMode"];
            }

            // The remaining reads must keep the same type and order as the writes; for example,
            // reading AnswerIndex as a string would shift every later field.
            this.Action = (RecordedActions)reader.ReadOptimizedInt32();
            this.AnswerIndex = reader.ReadOptimizedInt32();
            this.AnswerFreeText = reader.ReadOptimizedString();
            this.QuestionIndex = reader.ReadOptimizedInt32();
            this.QuestionDiffersBreakout = reader.ReadOptimizedInt32();
            this.UnitIndex = reader.ReadOptimizedInt32();
            this.MullingSiteIndexes = reader.ReadInt32Array();
            this.WindowSetId = reader.ReadOptimizedInt32();
            this.BrandId = reader.ReadOptimizedInt32();
            this.CustomChange = reader.ReadOptimizedString();
            // The && short-circuits, so for a version 1 entry no bool is consumed at all; the same
            // holds for the favorite flag below version 3.
            if (version >= 2 && reader.ReadBoolean())
            {
                this.ProductListSelection = new ProductListSelectionParameters();
                this.ProductListSelection.LoadBinarySerialization(reader);
            }
            if (version >= 3 && reader.ReadBoolean())
            {
                this.FavoriteId = reader.ReadOptimizedInt32();
            }
            // When this load is nested inside a parent's load, the reader stays open so the parent
            // can keep reading its remaining fields.
            if (CalledFromParent == false) reader.Close();
        }


        /// <summary>
        /// Private, so entries can only be created through the static factories in this class,
        /// which set Action and the matching fields together.
        /// </summary>
        private RecordedChange() { }

        /// <summary>
        /// Records the applied answer by its position among availableAnswers, matching on each
        /// answer's web Guid. For example, with answers A, B and C and the applied answer carrying
        /// B's Guid, AnswerIndex becomes 1. When there is no match, or either Guid is empty,
        /// AnswerIndex stays 0 and DisallowRestore is set. The loop does not break, so if several
        /// answers share the Guid, the last match wins.
        /// </summary>
        public static RecordedChange ApplyMultichoiceAnswer(List<QuestionSectionInformation> availableSections, QuestionInformation changedQuestion, IEnumerable<AnswerTag> availableAnswers, AnswerTag appliedAnswer)
        {
            RecordedChange record = new RecordedChange();
            record.Action = RecordedActions.ApplyMultichoiceAnswer;
            record.AnswerText = appliedAnswer.AnswerText;
            record.QuestionText = changedQuestion.QuestionText;
            // SetQuestion may already set DisallowRestore; the answer check below can only add to
            // that, never clear it.
            SetQuestion(record, availableSections, changedQuestion);

            bool allow = false;
            int jj = 0;
            foreach (AnswerTag answer in availableAnswers)
            {
                Guid answerGuid = answer.GetWebGuidIdentifier();
                Guid appliedGuid = appliedAnswer.GetWebGuidIdentifier();
                if (answerGuid != Guid.Empty && appliedGuid != Guid.Empty && answerGuid == appliedGuid)
                {
                    record.AnswerIndex = jj;
                    allow = true;
                }
                jj++;
            }
            if (!allow)
            {
                record.DisallowRestore = true;
            }

            return record;
        }
        /// <summary>
        /// The same text goes into AnswerFreeText, which is serialized, and into AnswerText, which
        /// is used only for display.
        /// </summary>
        public static RecordedChange ApplyTextAnswer(List<QuestionSectionInformation> availableSections, QuestionInformation changedQuestion, string appliedAnswer)
        {
            RecordedChange record = new RecordedChange();
            record.Action = RecordedActions.ApplyTextAnswer;
            record.AnswerText = appliedAnswer;
            record.AnswerFreeText = appliedAnswer;
            record.QuestionText = changedQuestion.QuestionText;
            SetQuestion(record, availableSections, changedQuestion);
            return record;
        }

        /// <summary>
        /// A null breakoutMode is recorded as null, and the two flag bits keep it distinct from
        /// false.
        /// </summary>
        public static RecordedChange SetQuestionBreakoutMode(List<QuestionSectionInformation> availableSections, QuestionInformation changedQuestion, bool? breakoutMode)
        {
            RecordedChange record = new RecordedChange();
            record.Action = RecordedActions.SetQuestionBreakoutMode;
            record.BreakoutMode = breakoutMode;
            record.QuestionText = changedQuestion.QuestionText;
            SetQuestion(record, availableSections, changedQuestion);
            return record;
        }

        /// <summary>
        /// Unlike the other factories, the caller chooses whether this entry can be restored; no
        /// index lookup happens here.
        /// </summary>
        public static RecordedChange Custom(string customData, bool disallowRestore)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.Custom,
                CustomChange = customData,
                DisallowRestore = disallowRestore
            };
        }

        /// <summary>
        /// The Guid is kept as text in AnswerFreeText using Guid.ToString's default hyphenated
        /// format.
        /// </summary>
        public static RecordedChange FinishAndCopy(Guid lineItemMasterID)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.FinishAndCopy,
                AnswerFreeText = lineItemMasterID.ToString(),
                DisallowRestore = false
            };
        }
        public static RecordedChange FinishAndNew()
        {
            return new RecordedChange()
            {
                Action = RecordedActions.FinishAndNew,
                DisallowRestore = false
            };
        }
        /// <summary>
        /// This entry is always marked not restorable, whereas FinishAndNew and FinishAndCopy are
        /// marked restorable.
        /// </summary>
        public static RecordedChange FinishAndNext()
        {
            return new RecordedChange()
            {
                Action = RecordedActions.FinishAndNext,
                DisallowRestore = true
            };
        }

        /// <summary>
        /// The invariant culture makes 2.5 always become "2.5", whatever the server culture is, so
        /// the value must be parsed back with the invariant culture too.
        /// </summary>
        public static RecordedChange TrySetQuantity(float quantity)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.ChangeQty,
                AnswerFreeText = quantity.ToString(CultureInfo.InvariantCulture),
                DisallowRestore = false
            };
        }

        /// <summary>
        /// Stores each selected site as its position in availableMullingSites, through
        /// SetMullingSites.
        /// </summary>
        public static RecordedChange StartProductSelectionForMullUnit(List<MullingSite> availableMullingSites, List<MullingSite> selectedSites)
        {
            RecordedChange record = new RecordedChange()
            {
                Action = RecordedActions.StartProductSelectionForMullUnit,
            };
            SetMullingSites(record, availableMullingSites, selectedSites);
            return record;
        }

        /// <summary>
        /// CustomChange holds bool.ToString text ("True" or "False"). The stacking point indexes
        /// are copied into an array as they are, without mapping, and a null list stays null.
        /// </summary>
        public static RecordedChange FinishMullingSubsession(bool autoSelectNewlyAddedUnits, List<int> stackingPointIndexes)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.FinishMullingSubsession,
                CustomChange = autoSelectNewlyAddedUnits.ToString(),
                MullingSiteIndexes = (stackingPointIndexes == null ? null : stackingPointIndexes.ToArray())
            };
        }

        /// <summary>
        /// Records the mulling site positions, the position of windowsetToCopy within
        /// windowGroup.WindowSets, and the auto-select flag as bool text; either helper may set
        /// DisallowRestore.
        /// </summary>
        public static RecordedChange CopyAndMullUnit(AWindowGroup windowGroup, AWindowset windowsetToCopy, List<MullingSite> availableMullingSites, List<MullingSite> selectedSites, bool autoSelectNewlyAddedUnits)
        {
            RecordedChange record = new RecordedChange()
            {
                Action = RecordedActions.CopyAndMullUnit
            };
            SetMullingSites(record, availableMullingSites, selectedSites);
            SetUnit(record, windowGroup, windowsetToCopy);
            record.CustomChange = autoSelectNewlyAddedUnits.ToString();
            return record;
        }

        /// <summary>
        /// If windowsetToDelete is not in windowGroup.WindowSets, UnitIndex stays 0 and the entry
        /// is marked not restorable.
        /// </summary>
        public static RecordedChange DeleteUnit(AWindowGroup windowGroup, AWindowset windowsetToDelete)
        {
            RecordedChange record = new RecordedChange()
            {
                Action = RecordedActions.DeleteUnit,
            };
            SetUnit(record, windowGroup, windowsetToDelete);
            return record;
        }

        /// <summary>
        /// The selection change type is stored as its integer value in text form, and the unit is
        /// given directly by index with no lookup.
        /// </summary>
        public static RecordedChange ChangeUnitSelection(int unitIndex, SelectionChangeType changeType)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.ChangeUnitSelection,
                UnitIndex = unitIndex,
                CustomChange = Convert.ToInt32(changeType).ToString()
            };
        }

        /// <summary>
        /// Packs three settings into CustomChange as "mode|numberWide|autoDefault". For example, a
        /// mode whose integer value is 2, numberWide 3 and true give "2|3|True", and a null
        /// numberWide gives "2||True", so a reader must split on '|' and keep empty fields.
        /// </summary>
        public static RecordedChange TryInitiateSessionFromWindowSetID(int brandId, int windowSetId, InitiateSessionFromWindowSetWhenToEnterConfigurationMode whenToEnterConfigurationMode, bool autoDefaultLayoutQuestions, int? numberWide)
        {
            RecordedChange record = new RecordedChange();
            record.Action = RecordedActions.TryInitiateSessionFromWindowSetID;
            record.BrandId = brandId;
            record.WindowSetId = windowSetId;
            record.CustomChange = Convert.ToInt32(whenToEnterConfigurationMode) + "|" + (numberWide.HasValue ? numberWide.Value.ToString() : String.Empty) + "|" + autoDefaultLayoutQuestions.ToString();
            return record;
        }

        /// <summary>
        /// The selection object is stored by reference, and it is serialized only when this entry
        /// is written.
        /// </summary>
        public static RecordedChange ApplyNewProductListTile(ProductListSelectionParameters selectionParameters)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.ApplyNewProductListTile,
                ProductListSelection = selectionParameters
            };
        }

        /// <summary>
        /// Only the favorite id is recorded, so this entry is serialized with the version 3
        /// favorite block.
        /// </summary>
        public static RecordedChange ConvertFavoriteToWindowGroup(int favoriteId)
        {
            return new RecordedChange()
            {
                Action = RecordedActions.ConvertFavoriteToWindowGroup,
                FavoriteId = favoriteId
            };
        }

        /// <summary>
        /// Builds a human-readable line for an entry, with fields chosen per Action. Actions with
        /// no case return an empty string. QuestionText and AnswerText are null on loaded entries,
        /// so those slots print empty. The ApplyNewProductListTile case reads ProductListSelection
        /// members directly.
        /// </summary>
        public static string LoadRecordedChangeInfo(RecordedChange recordEntry)
        {
            string recordInfoStr = String.Empty;
            string csvMullingSitesNames = null;

            if (recordEntry.MullingSiteIndexes != null)
            {
                // For example, indexes [0, 2, 5] become "0,2,5"; when there are no indexes the
                // value stays null, and String.Format prints a null argument as empty text.
                csvMullingSitesNames = String.Join(",", recordEntry.MullingSiteIndexes);
            }

            switch (recordEntry.Action)
            {
                case RecordedActions.ApplyMultichoiceAnswer:
                    recordInfoStr = String.Format(" Action: {0}, Question: {1}, Answer: {2}, AnswerIndex: {3} ",
                        recordEntry.Action.ToString(), recordEntry.QuestionText, recordEntry.AnswerText, recordEntry.AnswerIndex
                        );
                    break;

                case RecordedActions.ApplyTextAnswer:
                    recordInfoStr = String.Format(" Action: {0}, Question: {1}, Answer: {2} ",
                        recordEntry.Action.ToString(), recordEntry.QuestionText, recordEntry.AnswerText
                        );
                    break;

                case RecordedActions.SetQuestionBreakoutMode:
                    // A null BreakoutMode is printed as empty text.
                    recordInfoStr = String.Format(" Action: {0}, Question: {1}, BreakoutMode: {2} ",
                        recordEntry.Action.ToString(), recordEntry.QuestionText, recordEntry.BreakoutMode
                        );
                    break;

                case RecordedActions.StartProductSelectionForMullUnit:
                    recordInfoStr = String.Format(" Action: {0}, MullingSiteIndexes: {1} ",
                        recordEntry.Action.ToString(), csvMullingSitesNames
                        );
                    break;

                case RecordedActions.TryInitiateSessionFromWindowSetID:
                    recordInfoStr = String.Format(" Action: {0}, BrandId: {1}, WindowSetId: {2}, CustomChange: {3} ",
                        recordEntry.Action.ToString(),
                        recordEntry.BrandId, recordEntry.WindowSetId,
                        recordEntry.CustomChange
                        );
                    break;

                case RecordedActions.FinishMullingSubsession:
                    recordInfoStr = String.Format(" Action: {0}, CustomChange: {1}, MullingSiteIndexes: {2} ",
                        recordEntry.Action.ToString(), recordEntry.CustomChange, csvMullingSitesNames
                        );
                    break;
                case RecordedActions.Custom:
                    recordInfoStr = String.Format(" Action: {0}, CustomChange: {1} ",
                        recordEntry.Action.ToString(), recordEntry.CustomChange
                        );
                    break;
                case RecordedActions.ChangeQty:
                    recordInfoStr = String.Format(" Action: {0}, Quantity: {1} ",
                        recordEntry.Action.ToString(), recordEntry.AnswerFreeText
                        );
                    break;
                case RecordedActions.FinishAndCopy:
                    // For FinishAndCopy, AnswerFreeText holds the new line item master Guid that
                    // was written by FinishAndCopy.
                    recordInfoStr = String.Format(" Action: {0}, New LineItemMasterId: {1} ",
                        recordEntry.Action.ToString(), recordEntry.AnswerFreeText
                        );
                    break;

                case RecordedActions.ApplyNewProductListTile:
                    ProductListSelectionParameters productListParams = recordEntry.ProductListSelection;
                    recordInfoStr = String.Format(" Action: {0}, NewProductListBackendName: {1}, NewProductListTileBackendName: {2}, NewProductListTileDisplayName: {3}, NewProductListTileBrandId: {4} NewProductListSearchText: {5}, NewSelectedAnswers: {6}",
                        recordEntry.Action.ToString(),
                        productListParams.ProductListBackendName,
                        productListParams.ProductListTileBackendName,
                        productListParams.ProductListTileDisplayName,
                        productListParams.ProductListTileBrandID,
                        productListParams.ProductListSearchText,
                        productListParams.SelectedAnswers
                        );
                    break;

                case RecordedActions.CopyAndMullUnit:
                    recordInfoStr = String.Format(" Action: {0}, UnitIndex: {1}, CustomChange: {2}, MullingSiteIndexes: {3} ",
                        recordEntry.Action.ToString(), recordEntry.UnitIndex, recordEntry.CustomChange, csvMullingSitesNames
                        );
                    break;

                case RecordedActions.DeleteUnit:
                // DeleteUnit and ChangeUnitSelection share a format; for DeleteUnit, CustomChange
                // is normally null and prints as empty text.
                case RecordedActions.ChangeUnitSelection:
                    recordInfoStr = String.Format(" Action: {0}, UnitIndex: {1}, CustomChange: {2} ",
                        recordEntry.Action.ToString(), recordEntry.UnitIndex, recordEntry.CustomChange
                        );
                    break;

                case RecordedActions.FinishAndNext:
                case RecordedActions.FinishAndNew:
                    recordInfoStr = String.Format(" Action: {0}",
                        recordEntry.Action.ToString()
                        );
                    break;

                case RecordedActions.ConvertFavoriteToWindowGroup:
                    // Nullable<int>.ToString returns an empty string when there is no value, so a
                    // missing id prints as empty text.
                    recordInfoStr = String.Format(" Action: {0}, FavoriteId: {1} ",
                        recordEntry.Action.ToString(), recordEntry.FavoriteId.ToString()
                        );
                    break;
            }

            return recordInfoStr;
        }

        /// <summary>
        /// Finds the unit's position with List.IndexOf, which compares using the windowset's
        /// equality. When the unit is not found, UnitIndex keeps its current value (0 on a new
        /// entry) and the entry is marked not restorable.
        /// </summary>
        static void SetUnit(RecordedChange change, AWindowGroup windowGroup, AWindowset chosenWindowset)
        {
            int unitIndex = windowGroup.WindowSets.IndexOf(chosenWindowset);
            if (unitIndex < 0)
            {
                change.DisallowRestore = true;
                return;
            }

            change.UnitIndex = unitIndex;
        }

        /// <summary>
        /// Converts each selected site into its position in availableMullingSites; selectedSites
        /// must be non-null. Unmatched sites are dropped rather than stored as -1. For example,
        /// with available [S0, S1, S2, S3] and selected [S1, X, S3], the result is [1, 3] and
        /// DisallowRestore is set. Matched positions keep the order of selectedSites.
        /// </summary>
        static void SetMullingSites(RecordedChange change, List<MullingSite> availableMullingSites, List<MullingSite> selectedSites)
        {
            List<int> indexes = new List<int>(selectedSites.Count);
            foreach (MullingSite site in selectedSites)
            {
                int siteIndex = availableMullingSites.IndexOf(site);
                if (siteIndex < 0)
                {
                    change.DisallowRestore = true;
                    continue;
                }
                indexes.Add(siteIndex);
            }
            change.MullingSiteIndexes = indexes.ToArray();
        }

        /// <summary>
        /// Marks some question classes as not restorable, then records the question's position in
        /// the flattened question order, and marks the entry not restorable if no position is
        /// found.
        /// </summary>
        static void SetQuestion(RecordedChange change, List<QuestionSectionInformation> availableSections, QuestionInformation changedQuestion)
        {
            // These classes only set the flag; the switch does not return, so the index lookup
            // below still runs and fills QuestionIndex.
            switch (changedQuestion.QuestionClass)
            {
                case QuestionClass.NotSet:
                case QuestionClass.WindowGrilleConnectionPoints:
                case QuestionClass.WindowAppliedImage:
                case QuestionClass.MyFavorite:
                case QuestionClass.ProductMatches:
                    change.DisallowRestore = true;
                    break;

            }

            bool found = false;
            int index = 0;
            // An ordinary question is matched by comparing its UniqueIdentifier directly with each
            // enumerated question.
            if (changedQuestion.IsDiffersBreakoutQuestion == false)
            {
                change.QuestionDiffersBreakout = 0;

                foreach (QuestionInformation question in QuestionSectionInformation.EnumerateQuestions(availableSections))
                {
                    if (question.UniqueIdentifier == changedQuestion.UniqueIdentifier)
                    {
                        change.QuestionIndex = index;
                        found = true;
                        break;
                    }
                    index++;
                }
            }
            else
            {
                // The +1 keeps 0 free to mean an ordinary question.
                change.QuestionDiffersBreakout = changedQuestion.DiffersBreakoutIndex + 1;

                foreach (QuestionInformation question in QuestionSectionInformation.EnumerateQuestions(availableSections))
                {
                    // A breakout question is located through its parent: the parent whose
                    // sub-question at DiffersBreakoutIndex has the same identifier. The Count
                    // check keeps the indexer in range. For example, with DiffersBreakoutIndex 1
                    // and a matching parent at flattened position 4, QuestionIndex becomes 4 and
                    // QuestionDiffersBreakout becomes 2.
                    if (question.SubQuestions != null && question.SubQuestions.Count > changedQuestion.DiffersBreakoutIndex && question.SubQuestions[changedQuestion.DiffersBreakoutIndex].UniqueIdentifier == changedQuestion.UniqueIdentifier)
                    {
                        change.QuestionIndex = index;
                        found = true;
                        break;
                    }
                    index++;
                }
            }

            // On a miss, QuestionIndex keeps its current value, but the flag stops the stored
            // position from being used for a restore.
            if (!found)
            {
                change.DisallowRestore = true;
            }
        }

        /// <summary>
        /// The version argument is not used, so every version gets the same three names in the same
        /// order; renaming or reordering them would change how entries already saved are read.
        /// </summary>
        private FENMEROBitContainerCollection CreateFENMEROBitContainerCollection(short version)
        {
            return new FENMEROBitContainerCollection(new List<string>(new string[] { "DisallowRestore", "HasBreakoutMode", "BreakoutMode" }));
        }
    }

    /// <summary>
    /// Session timing and per-operation click statistics, serialized with the same version-first
    /// pattern as RecordedChange.
    /// </summary>
    public class WebConfiguratorSessionPerformanceInfo : AWTSWebServicesCommonBinarySerialization
    {
        protected const short _binarySerializeVersion = 1;

        public WebConfiguratorSessionPerformanceInfo()
        {
            // The dictionary is created once here and has a private setter, so
            // LoadBinarySerialization refills this same instance instead of replacing it.
            this.PerformanceOperationInfo = new Dictionary<PerformanceOperationType, PerformanceOperationInfo>();
        }

        /// <summary>
        /// Configuration time carried over from earlier session segments, which OnSessionTimeout
        /// adds to.
        /// </summary>
        public double PreviousSessionTimeToConfigureMS { get; set; }

        public DateTime ConfigurationStartTimeUTC { get; set; }

        public DateTime LastUserWorkflowUTC { get; set; }
        public double TotalProcessingMS { get; set; }
        public double AfterProductSelectionProcessingMS { get; set; }
        public PerformanceSessionInitType SessionInitType { get; set; }

        public Dictionary<PerformanceOperationType, PerformanceOperationInfo> PerformanceOperationInfo { get; private set; }
        public bool? CopyPreviousChoices { get; set; }

        /// <summary>
        /// Resets timing for the next line after Finish-and-New or a copy, starting both timestamps
        /// at newStartTime. PerformanceOperationInfo is not cleared, so per-operation counts keep
        /// building up across lines.
        /// </summary>
        public void ClearAfterAcceptAndNewOrCopyLine(DateTime newStartTime, bool IsFinishAndNew)
        {
            this.PreviousSessionTimeToConfigureMS = 0;
            this.ConfigurationStartTimeUTC = newStartTime;
            this.LastUserWorkflowUTC = newStartTime;
            this.TotalProcessingMS = 0;
            this.AfterProductSelectionProcessingMS = 0;
            // The flag picks which of the two session-start kinds is recorded for the new line.
            this.SessionInitType = IsFinishAndNew ? PerformanceSessionInitType.SessionInitFinishAndNew : PerformanceSessionInitType.SessionInitStartCopy;
            this.CopyPreviousChoices = null;
        }

        /// <summary>
        /// Adds the time from configuration start to the last user action. For example, a start of
        /// 10:00:00 and a last action at 10:05:30 add 330000 ms.
        /// </summary>
        public void OnSessionTimeout()
        {
            this.PreviousSessionTimeToConfigureMS += this.LastUserWorkflowUTC.Subtract(this.ConfigurationStartTimeUTC).TotalMilliseconds;
        }

        /// <summary>
        /// Doubles are written with plain Write and dates with WriteOptimized, and load must use
        /// the matching ReadDouble and ReadOptimizedDateTime calls in the same order.
        /// </summary>
        override protected byte[] GetBinarySerialization(SerializationWriter writer, Boolean CalledFromParent)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            writer.Write(this.PreviousSessionTimeToConfigureMS);
            writer.WriteOptimized(this.ConfigurationStartTimeUTC);
            writer.WriteOptimized(this.LastUserWorkflowUTC);
            writer.Write(this.TotalProcessingMS);
            writer.Write(this.AfterProductSelectionProcessingMS);
            writer.WriteOptimized((Int32)this.SessionInitType);
            // The entry count comes first, then for each entry the key's integer value, its
            // ClickCount and its ProcessingTimeMS, in that order.
            writer.WriteOptimized(this.PerformanceOperationInfo.Count);
            foreach (KeyValuePair<PerformanceOperationType, PerformanceOperationInfo> entry in this.PerformanceOperationInfo)
            {
                writer.WriteOptimized(Convert.ToInt32(entry.Key));
                writer.WriteOptimized(entry.Value.ClickCount);
                writer.Write(entry.Value.ProcessingTimeMS);
            }
            // A presence flag followed by the value, so a null CopyPreviousChoices takes a single
            // bool.
            if(CopyPreviousChoices != null)
            {
                writer.Write((bool)true);
                writer.Write((bool)CopyPreviousChoices);
            }
            else
            {
                writer.Write((bool)false);
            }
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Reads the fields back in the writer's order after rejecting any stored version newer
        /// than 1.
        /// </summary>
        override protected void LoadBinarySerialization(SerializationReader reader, Boolean CalledFromParent)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            this.PreviousSessionTimeToConfigureMS = reader.ReadDouble();
            this.ConfigurationStartTimeUTC = reader.ReadOptimizedDateTime();
            this.LastUserWorkflowUTC = reader.ReadOptimizedDateTime();
            this.TotalProcessingMS = reader.ReadDouble();
            this.AfterProductSelectionProcessingMS = reader.ReadDouble();
            this.SessionInitType = (PerformanceSessionInitType)reader.ReadOptimizedInt32();
            // Clearing first stops a reused instance from keeping stale entries; assigning through
            // the indexer means a repeated key keeps its last value.
            this.PerformanceOperationInfo.Clear();
            int iLookupCount = reader.ReadOptimizedInt32();            
            for(int i = 0; i < iLookupCount; ++i)
            {
                PerformanceOperationType operationType = (PerformanceOperationType)reader.ReadOptimizedInt32();
                PerformanceOperationInfo opInfo = new PerformanceOperationInfo();
                opInfo.ClickCount = reader.ReadOptimizedInt32();
                opInfo.ProcessingTimeMS = reader.ReadDouble();
                this.PerformanceOperationInfo[operationType] = opInfo;
            }
            // When the flag is false, the property is not assigned, so it keeps whatever value it
            // had (null on a new instance).
            if(reader.ReadBoolean())
            {
                CopyPreviousChoices = new bool?(reader.ReadBoolean());
            }
            

            if (CalledFromParent == false) reader.Close();
        }

    }

    /// <summary>
    /// Per-operation totals: how many times an operation ran and its accumulated processing time in
    /// milliseconds.
    /// </summary>
    public class PerformanceOperationInfo
    {
        public int ClickCount { get; set; }
        public double ProcessingTimeMS { get; set; }
    }

    /// <summary>
    /// Writes the three info link strings in the order icon, tooltip, link, using plain Write; load
    /// reads them with ReadString in the same order. It does not close the reader.
    /// </summary>
    static class InfoLinkDefaultsSerializer
    {
        const short _binarySerializeVersion = 1;

        public static void WriteSerialization(InfoLinkDefaults input, SerializationWriter writer)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            writer.Write(input.InfoLinkIconURL);
            writer.Write(input.InfoLinkToolTipMessage);
            writer.Write(input.InfoLinkURL);
        }

        public static InfoLinkDefaults LoadSerialization(SerializationReader reader)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            InfoLinkDefaults output = new InfoLinkDefaults();
            output.InfoLinkIconURL = reader.ReadString();
            output.InfoLinkToolTipMessage = reader.ReadString();
            output.InfoLinkURL = reader.ReadString();
            return output;
        }
    }

    /// <summary>
    /// A null list is written as count -1 and an empty list as 0, so loading returns null and an
    /// empty list respectively.
    /// </summary>
    static class GuidListSerializer
    {
        const short _binarySerializeVersion = 1;

        public static void WriteSerialization(List<Guid> input, SerializationWriter writer)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            if (input == null)
            {
                writer.WriteOptimized(-1);
                return;
            }

            writer.WriteOptimized(input.Count);
            foreach (Guid guid in input)
            {
                writer.Write(guid);
            }
        }

        public static List<Guid> LoadSerialization(SerializationReader reader)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            int count = reader.ReadOptimizedInt32();

            // Any negative count, not only -1, makes the load return null.
            if (count > -1)
            {
                List<Guid> output = new List<Guid>(count);
                if (count > 0)
                {
                    for (int ii = 0; ii < count; ii++)
                    {
                        output.Add(reader.ReadGuid());
                    }
                }
                return output;
            }
            return null;
        }
    }

    /// <summary>
    /// Layout: outer count, then for each outer entry its Guid key, the inner count, and the inner
    /// pairs of int key and Guid. The inner dictionaries must be non-null, because their Count is
    /// read when writing.
    /// </summary>
    static class GuidIntGuidMappingSerializer
    {
        const short _binarySerializeVersion = 1;

        public static void WriteSerialization(Dictionary<Guid, Dictionary<int, Guid>> input, SerializationWriter writer)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            if (input == null)
            {
                writer.WriteOptimized(-1);
                return;
            }

            writer.WriteOptimized(input.Count);
            foreach (KeyValuePair<Guid, Dictionary<int, Guid>> entry in input)
            {
                writer.Write(entry.Key);
                writer.WriteOptimized(entry.Value.Count);
                foreach (KeyValuePair<int, Guid> subEntry in entry.Value)
                {
                    writer.WriteOptimized(subEntry.Key);
                    writer.Write(subEntry.Value);
                }
            }
        }

        public static Dictionary<Guid, Dictionary<int, Guid>> LoadSerialization(SerializationReader reader)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            int count = reader.ReadOptimizedInt32();

            if (count > -1)
            {
                Dictionary<Guid, Dictionary<int, Guid>> output = new Dictionary<Guid, Dictionary<int, Guid>>(count);
                if (count > 0)
                {
                    for (int ii = 0; ii < count; ii++)
                    {
                        Guid answerValueID = reader.ReadGuid();
                        int subCount = reader.ReadOptimizedInt32();
                        Dictionary<int, Guid> value = new Dictionary<int, Guid>(subCount);
                        // The inner dictionary is added before it is filled; it is the same
                        // object, so the entries added afterwards show up in output.
                        output.Add(answerValueID, value);
                        if (subCount > 0)
                        {
                            for (int jj = 0; jj < subCount; jj++)
                            {
                                int questionIndex = reader.ReadOptimizedInt32();
                                Guid somethingID = reader.ReadGuid();
                                value.Add(questionIndex, somethingID);
                            }
                        }
                    }
                }
                return output;
            }
            return null;
        }
    }

    /// <summary>
    /// The same layout as the int-keyed mapping serializer, except that the inner keys are Guids
    /// written with plain Write.
    /// </summary>
    static class GuidGuidGuidMappingSerializer
    {
        const short _binarySerializeVersion = 1;

        public static void WriteSerialization(Dictionary<Guid, Dictionary<Guid, Guid>> input, SerializationWriter writer)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            if (input == null)
            {
                writer.WriteOptimized(-1);
                return;
            }

            writer.WriteOptimized(input.Count);
            foreach (KeyValuePair<Guid, Dictionary<Guid, Guid>> entry in input)
            {
                writer.Write(entry.Key);
                writer.WriteOptimized(entry.Value.Count);
                foreach (KeyValuePair<Guid, Guid> subEntry in entry.Value)
                {
                    writer.Write(subEntry.Key);
                    writer.Write(subEntry.Value);
                }
            }
        }

        public static Dictionary<Guid, Dictionary<Guid, Guid>> LoadSerialization(SerializationReader reader)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            int count = reader.ReadOptimizedInt32();

            if (count > -1)
            {
                Dictionary<Guid, Dictionary<Guid, Guid>> output = new Dictionary<Guid, Dictionary<Guid, Guid>>(count);
                if (count > 0)
                {
                    for (int ii = 0; ii < count; ii++)
                    {
                        Guid answerValueID = reader.ReadGuid();
                        int subCount = reader.ReadOptimizedInt32();
                        Dictionary<Guid, Guid> value = new Dictionary<Guid, Guid>(subCount);
                        output.Add(answerValueID, value);
                        if (subCount > 0)
                        {
                            for (int jj = 0; jj < subCount; jj++)
                            {
                                Guid questionID = reader.ReadGuid();
                                Guid somethingID = reader.ReadGuid();
                                value.Add(questionID, somethingID);
                            }
                        }
                    }
                }
                return output;
            }
            return null;
        }
    }

    /// <summary>
    /// Flat count-then-pairs layout of an int key and a Guid value, with -1 standing for a null
    /// dictionary.
    /// </summary>
    static class IntGuidDictonaryMappingSerializer
    {
        const short _binarySerializeVersion = 1;

        public static void WriteSerialization(Dictionary<int, Guid> input, SerializationWriter writer)
        {
            short version = _binarySerializeVersion;
            writer.WriteOptimized(version);

            if (input == null)
            {
                writer.WriteOptimized(-1);
                return;
            }
            writer.WriteOptimized(input.Count);
            foreach (KeyValuePair<int, Guid> entry in input)
            {
                writer.WriteOptimized((Int32)entry.Key);
                writer.Write((Guid)entry.Value);
            }
        }

        public static Dictionary<int, Guid> LoadSerialization(SerializationReader reader)
        {
            short version = reader.ReadOptimizedInt16();
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }

            int count = reader.ReadOptimizedInt32();

            if (count > -1)
            {
                Dictionary<int, Guid> output = new Dictionary<int, Guid>(count);
                if (count > 0)
                {
                    for (int ii = 0; ii < count; ii++)
                    {
                        int subIndex = reader.ReadOptimizedInt32();
                        Guid somethingID = reader.ReadGuid();
                        output.Add(subIndex, somethingID);
                    }
                }
                return output;
            }
            return null;
        }
    }
}
