using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A window of a product selection: its question groups, its panes and its grille
    /// application and pattern.
    /// </summary>
    public abstract partial class AWindow : AVSAObject, IMulled
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();
        public List<Glass> glass { get; set; } = new List<Glass>();
        public AGrilleApp Grilleapp { get; set; }
        public AGrillePattern Grillepattern { get; set; }
        public GrilleAppList AllGrilleApps { get; set; } = new GrilleAppList();
        public GrillePatternList AllGrillePatterns { get; set; } = new GrillePatternList();

        public AGrilleApp GetGrilleApp(int GAI)
        {
            return AllGrilleApps.Find(app => app.GAI == GAI);
        }

        public AGrillePattern GetGrillePattern(int GPI)
        {
            return AllGrillePatterns.Find(pattern => pattern.GPI == GPI);
        }

        /// <summary>Applies the current grille application to the window.</summary>
        public abstract void GrilleAppChange();

        /// <summary>Applies the current grille pattern to the window.</summary>
        public abstract void GrillePatternChange();

        public DetachedAnswerList DetachedAnswers { get; set; }

        public AWindowset ParentWindowset { get; set; }

        public int WID { get; set; }

        public WeltaRia.DimensionList Dimensions { get; set; }

        public AnsweredBy GrillePatternAnsweredBy { get; set; }

        public WindowObjectTypes ObjectType { get; set; }

        public int WrapID { get; set; }

        public SystemSettingList SystemSettings { get; set; }

        public string Moniker { get; set; }

        public ZALDETIAArrayList3 Standards { get; set; }

        /// <summary>Lets the PK window draw itself; a PK class draws.</summary>
        public virtual void DrawMe()
        {
        }

        public SubUnitList SubUnits { get; private set; } = new SubUnitList();

        public int SeriesID { get; set; }

        // The IDs are the catalog's numbers of the unit's product type, shape, base type and
        // configuration, which the load sets (140 casts the same columns to these enums).
        public int ProductTypeID { get { return (int)ProductType; } set { ProductType = (ProductTypes)value; } }

        public int ShapeID { get { return (int)Shape; } set { Shape = (WindowTypes)value; } }

        public int BaseProductTypeID { get { return (int)BaseProductType; } set { BaseProductType = (ProductTypes)value; } }

        public int ProductConfigurationID { get { return (int)ProductConfiguration; } set { ProductConfiguration = (ProductConfigurations)value; } }

        public int EntryDoorGroupID { get; set; }

        /// <summary>The answer of that backend name of the window's dimension of the given kind; null when there is none.</summary>
        public virtual Answer GetCallSizeAnswer(MeasurementTypes measurementType, string answerBackendName)
        {
            Dimension dimension = Dimensions == null ? null : Dimensions.FindByType(measurementType);
            return dimension == null ? null : dimension.Answers.Find(a => a.BackendName == answerBackendName);
        }

        public WeltaRia.Grille.AGrilleEngine GrilleEngine { get; set; }

        /// <summary>Answers a grille question with the answer of that name and records who answered it.</summary>
        public virtual bool SetGrilleQuestionToAnswer(Question question, string answerName, bool redraw, bool track, AnsweredBy answeredBy)
        {
            Answer answer = question.Answers.Find(a => a.BackendName == answerName);
            if (answer == null)
            {
                return false;
            }
            question.CurrentAnswer = answer;
            question.AnsweredBy = answeredBy;
            return true;
        }

        public WrappingQAGroup WrappingQAGroup { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }

        public virtual object Clone()
        {
            return Clone(false, DataAccess);
        }

        /// <summary>
        /// A copy of the window for another data access, with answers, sizes, grilles, panes, sub-units,
        /// mulls and results of its own: the data access caches a copy of a window it read and hands out
        /// copies of it (WeltaRia.Data), and the PK library makes a standard unit of a copy whose sizes it
        /// replaces (WeltaRia.PKLibrary); deep is kept for the PK classes that copy more.
        /// </summary>
        public virtual AWindow Clone(bool deep, WeltaRia.Data.IDataAccess dataAccess)
        {
            AWindow copy = (AWindow)MemberwiseClone();
            copy.DataAccess = dataAccess;
            copy.QuestionGroups = QuestionGroups?.Clone();
            copy.Dimensions = Dimensions?.Clone();
            copy.AllGrilleApps = new GrilleAppList();
            copy.AllGrilleApps.AddRange(AllGrilleApps.ConvertAll(app => app.Clone(dataAccess)));
            copy.Grilleapp = Grilleapp == null ? null : copy.GetGrilleApp(Grilleapp.GAI) ?? Grilleapp.Clone(dataAccess);
            copy.AllGrillePatterns = new GrillePatternList();
            copy.AllGrillePatterns.AddRange(AllGrillePatterns.ConvertAll(pattern => pattern.Clone(dataAccess)));
            copy.Grillepattern = Grillepattern == null ? null : copy.GetGrillePattern(Grillepattern.GPI) ?? Grillepattern.Clone(dataAccess);
            copy.glass = (List<Glass>)Activator.CreateInstance(glass.GetType());
            copy.glass.AddRange(glass);
            if (copy.Grillepattern != null) { copy.Grillepattern.window = copy; copy.Grillepattern.glass = copy.glass; }
            copy.SubUnits = new SubUnitList();
            copy.SubUnits.AddRange(SubUnits);
            copy.LeftMulls = new MullList(LeftMulls);
            copy.RightMulls = new MullList(RightMulls);
            copy.TopMulls = new MullList(TopMulls);
            copy.BottomMulls = new MullList(BottomMulls);
            copy.LimitationErrors = new LimitationList();
            copy.LimitationErrors.AddRange(LimitationErrors);
            copy.MultiLevelBOM = new MultilevelBomList();
            copy.MultiLevelBOM.AddRange(MultiLevelBOM);
            copy.PerformanceRatingValues = new PerformanceRatingValueList();
            foreach (PerformanceRatingValue value in PerformanceRatingValues)
                copy.PerformanceRatingValues.Add(value);
            return copy;
        }

        public DimensionGroup DimensionGroup { get; set; }

        public bool IsSubUnit { get; set; }

        public StandardList StandardsCouldBeNull { get; set; }

        public GrilleQuestionGroup GrilleQuestionGroup { get; set; }

        /// <summary>Sets up the window before its answers are loaded; a PK class adds its own.</summary>
        public virtual void InitializeWindow()
        {
        }

        /// <summary>Sets up the window after its answers are loaded: it takes its grille engine from its data access; a PK class adds its own.</summary>
        public virtual void InitializeWindowAfterLoad()
        {
            GrilleEngine = (WeltaRia.Grille.AGrilleEngine)DataAccess.GetGrilleEngine();
        }

        /// <summary>Takes the answers of the given templates; a PK class applies them.</summary>
        public virtual void LoadFromTemplates(object templates)
        {
        }

        /// <summary>Lets the PK window react to a change of its answers; a PK class adds its own.</summary>
        public virtual void TrackQuestionChange()
        {
        }

        // The unit's place in the drawing, in inches: EndX and EndY follow from the start and size.
        public float StartX { get; set; }
        public float StartY { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public float EndX
        {
            get { return StartX + Width; }
            set { Width = value - StartX; }
        }

        public float EndY
        {
            get { return StartY + Height; }
            set { Height = value - StartY; }
        }

        private string seriesName;

        /// <summary>The unit's series: its window set's (which the data load and the saved set carry; a unit saves only its series ID), unless set on the unit.</summary>
        public string SeriesName
        {
            get { return seriesName ?? ParentWindowset?.SeriesName; }
            set { seriesName = value; }
        }
        public string SeriesDisplayName { get; set; }
        public string ProductTypeDisplayName { get; set; }
        public string BaseProductTypeDisplayName { get; set; }
        public string ShapeDisplayName { get; set; }
        public string ProductConfigurationDisplayName { get; set; }
        public string SubUnitName { get; set; }
        public string SubUnitDisplayName { get; set; }
        public string ProductCode { get; set; }
        public string ShortDescription { get; set; }
        public string Subline { get; set; }

        /// <summary>The unit's mark on the drawing and in descriptions ("A", "B"...).</summary>
        public string VisualIndicator { get; set; }

        public WindowTypes Shape { get; set; }

        /// <summary>The unit's shape, as its window type.</summary>
        public WindowTypes WindowType
        {
            get { return Shape; }
            set { Shape = value; }
        }

        /// <summary>True when the unit is a rectangle.</summary>
        public bool Rectangle
        {
            get { return Shape == WindowTypes.Rectangle; }
        }

        public ProductTypes ProductType { get; set; }
        public ProductTypes BaseProductType { get; set; }
        public ProductConfigurations ProductConfiguration { get; set; }
        public SubUnitTypes SubUnitType { get; set; }
        public FacingTypes Facing { get; set; }
        public StandardWindowLocations WindowLocation { get; set; }
        public WindowTemplates CurrentTemplates { get; set; }

        public int BackendID { get; set; }
        public int NumberOfUnits { get; set; }
        public int LeadTime { get; set; }
        public int PurchasingLeadTime { get; set; }

        /// <summary>The unit this sub-unit belongs to; Nothing for a unit.</summary>
        public AWindow ParentWindow { get; set; }

        /// <summary>The unit this sub-unit belongs to (ParentWindow).</summary>
        public AWindow Parent
        {
            get { return ParentWindow; }
        }

        public AVSACommon ParentCommon { get; set; }
        public AVSAWrapping ParentWrapping { get; set; }

        /// <summary>The window group of the unit's window set.</summary>
        public AWindowGroup GetWindowGroup()
        {
            AWindow unit = this;
            while (unit.ParentWindow != null)
                unit = unit.ParentWindow;
            return unit.ParentWindowset == null ? null : unit.ParentWindowset.ParentWindowGroup;
        }

        /// <summary>The unit's advanced drawing parametric (a PK library object), when it has one.</summary>
        public object ADP { get; set; }

        /// <summary>What the unit draws.</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();

        /// <summary>The unit's bill of materials, assembly by assembly.</summary>
        public MultilevelBomList MultiLevelBOM { get; set; } = new MultilevelBomList();

        public System.Data.DataTable BOMConditionsDataTable { get; set; }
        public Question ModelQuestion { get; set; }

        public PerformanceRatingValueList PerformanceRatingValues { get; set; } = new PerformanceRatingValueList();
        public LimitationList LimitationErrors { get; set; } = new LimitationList();

        // The mulls on each side of the unit, and the first of each.
        public MullList LeftMulls { get; set; } = new MullList();
        public MullList RightMulls { get; set; } = new MullList();
        public MullList TopMulls { get; set; } = new MullList();
        public MullList BottomMulls { get; set; } = new MullList();

        public Mull LeftMull { get { return LeftMulls.Count > 0 ? LeftMulls[0] : null; } set { SetMull(LeftMulls, value); } }
        public Mull RightMull { get { return RightMulls.Count > 0 ? RightMulls[0] : null; } set { SetMull(RightMulls, value); } }
        public Mull TopMull { get { return TopMulls.Count > 0 ? TopMulls[0] : null; } set { if (TopMulls.Count > 0) TopMulls[0] = value; else TopMulls.Insert(0, value); } }
        public Mull BottomMull { get { return BottomMulls.Count > 0 ? BottomMulls[0] : null; } set { if (BottomMulls.Count > 0) BottomMulls[0] = value; else BottomMulls.Insert(0, value); } }

        // The units mulled to each side: those across the side's mulls.
        public WindowList GetWindowsMulledToLeft()
        {
            return MulledWindows(LeftMulls, m => m.LeftWindows);
        }

        public WindowList GetWindowsMulledToRight()
        {
            return MulledWindows(RightMulls, m => m.RightWindows);
        }

        public WindowList GetWindowsMulledToBottom()
        {
            return MulledWindows(BottomMulls, m => m.BottomWindows);
        }

        private WindowList MulledWindows(MullList mulls, Func<Mull, WindowList> across)
        {
            WindowList windows = new WindowList();
            foreach (Mull mull in mulls)
                foreach (AWindow window in across(mull))
                    if (window != this && !windows.Contains(window))
                        windows.Add(window);
            return windows;
        }

        /// <summary>The unit's grille application, or that of the unit it belongs to (the editor's rules where sub-units use their unit's grilles).</summary>
        public AGrilleApp GetGrilleAppFromThisOrParent()
        {
            if (Grilleapp != null || ParentWindow == null)
                return Grilleapp;
            return ParentWindow.GetGrilleAppFromThisOrParent();
        }

        /// <summary>The main unit a sub-unit belongs to, as the PK's SharedLibrary.GetMainWindow finds it (a unit is its own).</summary>
        public AWindow GetMainWindow() => ParentWindow == null ? this : ParentWindow.GetMainWindow();

        /// <summary>The unit's grille pattern, or that of the unit it belongs to.</summary>
        public AGrillePattern GetGrillePatternFromThisOrParent()
        {
            if (Grillepattern != null || ParentWindow == null)
                return Grillepattern;
            return ParentWindow.GetGrillePatternFromThisOrParent();
        }

        /// <summary>Sets Found to the unit's dimension of that name; false, and Found unchanged, when it has none.</summary>
        public bool FindDimension(string Name, ref Dimension Found)
        {
            Dimension dimension = Dimensions == null ? null : Dimensions[Name];
            if (dimension == null)
                return false;
            Found = dimension;
            return true;
        }

        /// <summary>Sets the value of the unit's dimension of that name.</summary>
        public void SetDimensionValue(string Name, float Value)
        {
            Dimensions.SetDimensionValue(Name, Value);
        }

        /// <summary>Runs when a dimension of the unit changes; a PK unit class answers the dimensions that follow from it.</summary>
        public virtual void DimensionChangeLogic(Dimension ChangedDimension, Dimension OriginalDimension)
        {
        }

        /// <summary>The backend name of the current answer of a question of the unit; "" when the group, question or answer is missing.</summary>
        public string GetQuestionCurrentBackEndValue(string GroupName, string QuestionName)
        {
            QuestionGroup group = QuestionGroups == null ? null : QuestionGroups[GroupName];
            Question question = group == null ? null : group.Questions[QuestionName];
            if (question == null || question.CurrentAnswer == null)
                return string.Empty;
            return question.CurrentAnswer.BackendName;
        }

        /// <summary>Sets Group and Found to the group and question of those IDs (as text) or back-end names, as the generated
        /// scripts name them; false when the unit has none.</summary>
        public bool FindQuestion(string GroupID, string QuestionID, ref QuestionGroup Group, ref Question Found)
        {
            if (QuestionGroups == null)
                return false;
            foreach (QuestionGroup group in QuestionGroups)
            {
                if (!string.Equals(group.ID.ToString(), GroupID, StringComparison.OrdinalIgnoreCase) && !string.Equals(group.BackendName, GroupID, StringComparison.OrdinalIgnoreCase))
                    continue;
                foreach (Question question in group.Questions)
                {
                    if (string.Equals(question.QuestionID.ToString(), QuestionID, StringComparison.OrdinalIgnoreCase) || string.Equals(question.BackendName, QuestionID, StringComparison.OrdinalIgnoreCase))
                    {
                        Group = group;
                        Found = question;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>The unit this window belongs to (itself for a unit) and its sub-units at every depth, as the generated rules check "any subunit in this unit".</summary>
        public WindowList GetParentWindowAndAllSubUnits()
        {
            AWindow unit = this;
            while (unit.ParentWindow != null)
                unit = unit.ParentWindow;
            WindowList windows = new WindowList();
            windows.Add(unit);
            windows.AddRange(unit.SubUnits.GetAllSubUnits());
            return windows;
        }

        /// <summary>
        /// Fills the list with the unit's glass, as the generated rules read a glass question or size from its first:
        /// the window's own; from its main unit where FromMainWindow (a sub-unit whose conditions use the unit's grilles),
        /// and with that unit's sub-units' glass where IncludeSubUnits.
        /// </summary>
        public void GetGlassObjects(List<Glass> GlassList, bool FromMainWindow, bool IncludeSubUnits)
        {
            AWindow unit = FromMainWindow ? GetMainWindow() : this;
            GlassList.AddRange(unit.glass);
            if (IncludeSubUnits)
                foreach (AWindow subUnit in unit.SubUnits.GetAllSubUnits())
                    GlassList.AddRange(subUnit.glass);
        }

        /// <summary>The unit's sub-units whose names contain the text.</summary>
        public WindowList FindSubUnits(string NameContains)
        {
            WindowList found = new WindowList();
            foreach (AWindow subUnit in SubUnits)
                if (subUnit.SubUnitName != null && subUnit.SubUnitName.IndexOf(NameContains, StringComparison.OrdinalIgnoreCase) >= 0)
                    found.Add(subUnit);
            return found;
        }
    }
}
