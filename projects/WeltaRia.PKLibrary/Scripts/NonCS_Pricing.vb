' The generic pricing base of the PK library's generated pricing scripts (GeneratedScript_Pricing), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. 
Public MustInherit Class NonCS_Pricing
    Inherits VSAPKLibrary

    ''' <summary>The kind of a price modifier; the generator writes Discount, Promotion or CatalogListPrice for a standard PK 1035 and later (no part numbers them, and nothing reads their numbers).</summary>
    Public Enum ScriptPriceModCategory
        None
        Standard
        eSalesPricing
        Discount
        Promotion
        CatalogListPrice
    End Enum

    ''' <summary>One price modifier of a unit, mull, window set or the order: its name, limits and amount.</summary>
    Public Class ScriptPriceMod
        ''' <summary>The form the generator writes for a standard PK before 1035 with no default quantity: no default (-1), description, category or note.</summary>
        Public Sub New(ByVal Name As String, ByVal Temporary As Boolean, ByVal ID As Integer, ByVal MinValue As Single, ByVal MaxValue As Single)
            Me.New(Name, Temporary, ID, MinValue, MaxValue, -1.0F, "", ScriptPriceModCategory.None, "")
        End Sub
        ''' <summary>The form the generator writes for a standard PK before 1035 with a default quantity, and its profile category.</summary>
        Public Sub New(ByVal Name As String, ByVal Temporary As Boolean, ByVal ID As Integer, ByVal MinValue As Single, ByVal MaxValue As Single, ByVal DefaultValue As Single, Optional ByVal Description As String = "")
            Me.New(Name, Temporary, ID, MinValue, MaxValue, DefaultValue, Description, ScriptPriceModCategory.None, "")
        End Sub
        Public Sub New(ByVal Name As String, ByVal Temporary As Boolean, ByVal ID As Integer, ByVal MinValue As Single, ByVal MaxValue As Single, ByVal DefaultValue As Single, ByVal Description As String, ByVal Category As ScriptPriceModCategory, ByVal Note As String)
            Me.Name = Name
            Me.Temporary = Temporary
            Me.ID = ID
            Me.MinValue = MinValue
            Me.MaxValue = MaxValue
            Me.DefaultValue = DefaultValue
            Me.Description = Description
            Me.Category = Category
            Me.Note = Note
            If DefaultValue > -1 Then Me.Quantity = DefaultValue
        End Sub
        Public Property Name As String
        Public Property ID As Integer
        Public Property MinValue As Single
        Public Property MaxValue As Single
        Public Property DefaultValue As Single
        Public Property Description As String
        Public Property Category As ScriptPriceModCategory
        Public Property Note As String

        ''' <summary>The amount, kept within MinValue and MaxValue; IsSet once a rule set it.</summary>
        Public Property Value As Single
        Public Property IsSet As Boolean

        ''' <summary>The quantity (from the default quantity the generator writes sixth, when it is over -1) and the item number a rule set.</summary>
        Public Property Quantity As Single
        Public Property ItemNumber As Single

        ''' <summary>True for a modifier that is not kept with the price; true when it is shown even at 0.</summary>
        Public Property Temporary As Boolean
        Public Property VisibleWhenZero As Boolean
    End Class

    ''' <summary>The price modifiers of one priced object.</summary>
    Public Class ScriptPriceModList
        Inherits List(Of ScriptPriceMod)
        Public Sub New()
        End Sub
        Public Sub New(ByVal Capacity As Integer)
            MyBase.New(Capacity)
        End Sub

        ''' <summary>The modifier of that name; Nothing when there is none.</summary>
        Public Function FindByName(ByVal Name As String) As ScriptPriceMod
            Return Find(Function(pm) pm.Name = Name)
        End Function
    End Class

    ''' <summary>The price modifier containers of the units, mulls or window sets (or a window set's units) a rule reads a modifier of.</summary>
    Public Class PriceModContainerList
        Inherits List(Of PriceModContainer)

        ''' <summary>The amounts of the modifier of that name in the containers, added up; 0 when none has it.</summary>
        Public Function GetPriceModValue(ByVal Name As String) As Single
            Dim fTotal As Single = 0
            For Each oContainer As PriceModContainer In Me
                fTotal += oContainer.GetPriceModValue(Name)
            Next
            Return fTotal
        End Function

        ''' <summary>The amounts of the modifier of that name on the containers' sub-units of that kind, added up.</summary>
        Public Function GetPriceModValue(ByVal Name As String, ByVal SubUnitType As SubUnitTypes) As Single
            Dim fTotal As Single = 0
            For Each oContainer As PriceModContainer In Me
                fTotal += oContainer.GetPriceModValue(Name, SubUnitType)
            Next
            Return fTotal
        End Function

        ''' <summary>The quantities of the modifier of that name in the containers (or on their sub-units of that kind), added up.</summary>
        Public Function GetPriceModQuantity(ByVal Name As String) As Single
            Dim fTotal As Single = 0
            For Each oContainer As PriceModContainer In Me
                fTotal += oContainer.GetPriceModQuantity(Name)
            Next
            Return fTotal
        End Function
        Public Function GetPriceModQuantity(ByVal Name As String, ByVal SubUnitType As SubUnitTypes) As Single
            Dim fTotal As Single = 0
            For Each oContainer As PriceModContainer In Me
                fTotal += oContainer.GetPriceModQuantity(Name, SubUnitType)
            Next
            Return fTotal
        End Function
    End Class

    ''' <summary>The price modifier containers of a unit's sub-units, by sub-unit kind (an empty list for a kind it has none of).</summary>
    Public Class SubUnitPriceModContainers
        Inherits Dictionary(Of SubUnitTypes, List(Of PriceModContainer))

        Default Public Overloads ReadOnly Property Item(ByVal SubUnitType As SubUnitTypes) As List(Of PriceModContainer)
            Get
                If Not ContainsKey(SubUnitType) Then MyBase.Item(SubUnitType) = New List(Of PriceModContainer)
                Return MyBase.Item(SubUnitType)
            End Get
        End Property
    End Class

    ''' <summary>A priced object (unit, sub-unit, glass, mull, window set or the order) and its price modifiers.</summary>
    Public Class PriceModContainer
        Public Property ContainingUnit As AWindow
        Public Property ContainingGlass As Glass
        Public Property ContainingMull As Mull
        Public Property ContainingWindowset As AWindowset
        Public Property lPriceMods As New ScriptPriceModList
        Public ReadOnly Property lSubUnits As New SubUnitPriceModContainers

        ''' <summary>The text put before and after a modifier's name when it is reported.</summary>
        Public Property ModNamePrefix As String = ""
        Public Property ModNameSuffix As String = ""

        ''' <summary>Sets the amount of the modifier of that name, kept within its limits; False when there is none.</summary>
        Public Function SetPriceModValue(ByVal Name As String, ByVal Value As Single) As Boolean
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            If oMod Is Nothing Then Return False
            oMod.Value = Math.Min(Math.Max(Value, oMod.MinValue), oMod.MaxValue)
            oMod.IsSet = True
            Return True
        End Function

        ''' <summary>The amount of the modifier of that name; 0 when there is none.</summary>
        Public Function GetPriceModValue(ByVal Name As String) As Single
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            If oMod Is Nothing Then Return 0
            Return oMod.Value
        End Function

        ''' <summary>The amounts of the modifier of that name on the sub-units of that kind, added up; 0 when there is none.</summary>
        Public Function GetPriceModValue(ByVal Name As String, ByVal SubUnitType As SubUnitTypes) As Single
            Dim fTotal As Single = 0
            For Each oSubUnit As PriceModContainer In lSubUnits(SubUnitType)
                fTotal += oSubUnit.GetPriceModValue(Name)
            Next
            Return fTotal
        End Function

        ''' <summary>Sets the quantity, or the item number, of the modifier of that name; False when there is none.</summary>
        Public Function SetPriceModQuantity(ByVal Name As String, ByVal Quantity As Single) As Boolean
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            If oMod Is Nothing Then Return False
            oMod.Quantity = Quantity
            Return True
        End Function
        Public Function SetPriceModItemNumber(ByVal Name As String, ByVal ItemNumber As Single) As Boolean
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            If oMod Is Nothing Then Return False
            oMod.ItemNumber = ItemNumber
            Return True
        End Function

        ''' <summary>The quantity, or the item number, of the modifier of that name; 0 when there is none.</summary>
        Public Function GetPriceModQuantity(ByVal Name As String) As Single
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            Return If(oMod Is Nothing, 0, oMod.Quantity)
        End Function
        Public Function GetPriceModItemNumber(ByVal Name As String) As Single
            Dim oMod As ScriptPriceMod = lPriceMods.FindByName(Name)
            Return If(oMod Is Nothing, 0, oMod.ItemNumber)
        End Function

        ''' <summary>The quantities of the modifier of that name on the sub-units of that kind, added up.</summary>
        Public Function GetPriceModQuantity(ByVal Name As String, ByVal SubUnitType As SubUnitTypes) As Single
            Dim fTotal As Single = 0
            For Each oSubUnit As PriceModContainer In lSubUnits(SubUnitType)
                fTotal += oSubUnit.GetPriceModQuantity(Name)
            Next
            Return fTotal
        End Function

        ''' <summary>
        ''' Makes a container for each sub-unit of the unit whose kind is listed, under that kind in
        ''' lSubUnits; each listed kind gets its list, empty when the unit has none of it.
        ''' </summary>
        Public Sub SetupSubunitHierarchy(ByVal SubUnitTypesToPrice As IEnumerable(Of SubUnitTypes))
            lSubUnits.Clear()
            For Each eType As SubUnitTypes In SubUnitTypesToPrice
                Dim lContainers As List(Of PriceModContainer) = lSubUnits(eType)
                If ContainingUnit Is Nothing Then Continue For
                For Each oSubUnit As AWindow In ContainingUnit.SubUnits.GetByType(eType)
                    lContainers.Add(New PriceModContainer With {.ContainingUnit = oSubUnit})
                Next
            Next
        End Sub
    End Class

    ''' <summary>What a custom pricing function is run for: the price modifiers, in a price book, of the unit (or the sub-unit's unit), the sub-unit and the mull they are for.</summary>
    Public Class CustomPricingFunctionParam
        Public Sub New(ByVal PriceMods As PriceModContainer, ByVal PriceBookID As Integer)
            Me.PriceMods = PriceMods
            Me.PriceBookID = PriceBookID
        End Sub
        Public Property PriceMods As PriceModContainer
        Public Property PriceBookID As Integer

        Public ReadOnly Property Window As AWindow
            Get
                If PriceMods Is Nothing OrElse PriceMods.ContainingUnit Is Nothing Then Return Nothing
                If PriceMods.ContainingUnit.ParentWindow IsNot Nothing Then Return PriceMods.ContainingUnit.ParentWindow
                Return PriceMods.ContainingUnit
            End Get
        End Property

        Public ReadOnly Property SubUnit As AWindow
            Get
                If PriceMods Is Nothing OrElse PriceMods.ContainingUnit Is Nothing OrElse PriceMods.ContainingUnit.ParentWindow Is Nothing Then Return Nothing
                Return PriceMods.ContainingUnit
            End Get
        End Property

        Public ReadOnly Property Mull As Mull
            Get
                Return If(PriceMods Is Nothing, Nothing, PriceMods.ContainingMull)
            End Get
        End Property
    End Class

    ''' <summary>The price modifiers a custom pricing condition is evaluated for.</summary>
    Public Class CustomPricingConditionParam
        Inherits CustomPricingFunctionParam
        Public Sub New(ByVal PriceMods As PriceModContainer, ByVal PriceBookID As Integer)
            MyBase.New(PriceMods, PriceBookID)
        End Sub
    End Class

    ''' <summary>The price modifiers a custom pricing value is computed for, in a price book.</summary>
    Public Class CustomPricingValueParam
        Inherits CustomPricingConditionParam
        Public Sub New(ByVal PriceMods As PriceModContainer, ByVal PriceBookID As Integer)
            MyBase.New(PriceMods, PriceBookID)
        End Sub
    End Class

    ''' <summary>One step of the pricing history: which modifier a rule set, on which unit, how and to what.</summary>
    Public Class PricingHistoryEntry
        Public Property ModName As String
        Public Property Value As Single
        Public Property WindowIndex As Integer
        Public Property SubUnitIndex As Integer
        Public Property SubUnitType As SubUnitTypes
        Public Property MullIndex As Integer
        Public Property Operation As String
        Public Property RuleID As Integer
        Public Property BaseValue As Single
        Public Property NoFormat As Boolean
    End Class

    Protected m_Common As AVSACommon
    Protected m_iPriceBookID As Integer
    Protected m_lUnitPriceMods As New PriceModContainerList
    Protected m_lMullPriceMods As New PriceModContainerList
    Protected m_lWindowsetPriceMods As New PriceModContainerList
    ''' <summary>For each window set, by its index, the containers of the units it holds.</summary>
    Protected m_lWindowsetUnitPriceMods As New List(Of PriceModContainerList)
    Protected m_CommonPriceMods As New PriceModContainer

    ''' <summary>What the rules set, in the order they ran.</summary>
    Public ReadOnly Property PricingHistory As New List(Of PricingHistoryEntry)

    ''' <summary>Records that a rule set a modifier (see PricingHistoryEntry); the rules pass the indexes as Single, and strPreCat, which one rule passes, is named by nothing and not read.</summary>
    Protected Sub AddPricingHistory(ByVal ModName As String, ByVal Value As Single, Optional ByVal WindowIndex As Single = -1, Optional ByVal SubUnitIndex As Single = -1, Optional ByVal SubUnitType As SubUnitTypes = SubUnitTypes.NotSpecified, Optional ByVal MullIndex As Single = -1, Optional ByVal Operation As String = "=", Optional ByVal RuleID As Integer = 0, Optional ByVal BaseValue As Single = 0, Optional ByVal blnNoFormat As Boolean = False, Optional ByVal strPreCat As String = "")
        PricingHistory.Add(New PricingHistoryEntry With {.ModName = ModName, .Value = Value, .WindowIndex = CInt(WindowIndex), .SubUnitIndex = CInt(SubUnitIndex), .SubUnitType = SubUnitType, .MullIndex = CInt(MullIndex), .Operation = Operation, .RuleID = RuleID, .BaseValue = BaseValue, .NoFormat = blnNoFormat})
    End Sub

    ''' <summary>True when the question exists and is shown.</summary>
    Protected Function IsVisible(ByVal SourceQuestion As Question) As Boolean
        Return SourceQuestion IsNot Nothing AndAlso SourceQuestion.Visible
    End Function

    ''' <summary>
    ''' The price of a dimension price table row for the dimension set's size (SizeOf), in the price group and the quote's price book (the data access matches the row), rounding first the dimension
    ''' RoundFirstBy names when the data access's lookup knows it (else width first, its default).
    ''' </summary>
    Protected Function DimensionalLookup(ByVal SourceUnit As AWindow, ByVal SourceGlass As Glass, ByVal DimensionSet As DimensionSets, ByVal UseCallSize As Boolean, ByVal RoundFirstBy As RoundFirst, ByVal PriceTable As String, ByVal PriceGroup As Integer) As Single
        Dim fWidth, fHeight As Single
        SizeOf(SourceUnit, SourceGlass, Nothing, DimensionSet, 0, RoundingDirections.None, fWidth, fHeight)
        Return LookupBySize(DataAccess, PriceTable, PriceGroup.ToString(), fWidth, fHeight, RoundFirstBy, m_iPriceBookID)
    End Function

    ''' <summary>A window set's dimensional lookup, as the generator writes it for a window set's price modifier: the window set, the lookup's arguments, the price book and the data access.</summary>
    Public Class WindowsetPricingDimensionLookupParams
        Public Sub New(ByVal SourceWindowset As AWindowset, ByVal DimensionSet As DimensionSets, ByVal UseCallSize As Boolean, ByVal RoundFirstBy As RoundFirst, ByVal PriceTable As String, ByVal PriceGroup As Integer, ByVal PriceBookID As Integer, ByVal DataAccess As IDataAccess)
            Me.Windowset = SourceWindowset : Me.DimensionSet = DimensionSet : Me.RoundFirstBy = RoundFirstBy : Me.PriceTable = PriceTable : Me.PriceGroup = PriceGroup : Me.PriceBookID = PriceBookID : Me.DataAccess = DataAccess
        End Sub
        Public ReadOnly Property Windowset As AWindowset
        Public ReadOnly Property DimensionSet As DimensionSets
        Public ReadOnly Property RoundFirstBy As RoundFirst
        Public ReadOnly Property PriceTable As String
        Public ReadOnly Property PriceGroup As Integer
        Public ReadOnly Property PriceBookID As Integer
        Public ReadOnly Property DataAccess As IDataAccess
    End Class

    ''' <summary>The price of a dimension price table row for the window set's dimension set's size, looked up as a unit's is.</summary>
    Protected Function DimensionalLookup(ByVal Params As WindowsetPricingDimensionLookupParams) As Single
        Dim fWidth, fHeight As Single
        SizeOf(Nothing, Nothing, Params.Windowset, Params.DimensionSet, 0, RoundingDirections.None, fWidth, fHeight)
        Return LookupBySize(Params.DataAccess, Params.PriceTable, Params.PriceGroup.ToString(), fWidth, fHeight, Params.RoundFirstBy, Params.PriceBookID)
    End Function

    Private Shared Function LookupBySize(ByVal DataAccess As IDataAccess, ByVal PriceTable As String, ByVal PriceGroup As String, ByVal Width As Single, ByVal Height As Single, ByVal RoundFirstBy As RoundFirst, ByVal PriceBookID As Integer) As Single
        Dim eReturnCode As PricingReturnCodes
        Dim oAppDataAccess As WeltaRia.Data.IAppDataAccess = TryCast(DataAccess, WeltaRia.Data.IAppDataAccess)
        Select Case RoundFirstBy
            Case RoundFirst.Height, RoundFirst.Width, RoundFirst.HeightBothWidth, RoundFirst.WidthBothHeight
                If oAppDataAccess IsNot Nothing Then Return oAppDataAccess.LookupPricingDim(PriceTable, PriceGroup, Width, Height, eReturnCode, RoundFirstBy, PriceBookID)
        End Select
        Return DataAccess.LookupPricingDim(PriceTable, PriceGroup, Width, Height, eReturnCode, PriceBookID)
    End Function

    ''' <summary>
    ''' The area of the dimension set in square inches (its width by its height, as DimensionalLookup reads them), rounded as the editor's pricing
    ''' variable writes its rounding: each size first to the pre-rounding precision in the pre-rounding
    ''' direction, the area then to the post-rounding precision in the post-rounding direction; a precision
    ''' of 0 or the direction None rounds nothing.
    ''' </summary>
    Protected Function CalculateArea(ByVal SourceUnit As AWindow, ByVal SourceGlass As Glass, ByVal DimensionSet As DimensionSets, Optional ByVal PrePrecision As Single = 0, Optional ByVal PreDirection As RoundingDirections = RoundingDirections.None, Optional ByVal PostPrecision As Single = 0, Optional ByVal PostDirection As RoundingDirections = RoundingDirections.None, Optional ByVal SourceWindowset As AWindowset = Nothing) As Single
        Dim fWidth, fHeight As Single
        SizeOf(SourceUnit, SourceGlass, SourceWindowset, DimensionSet, PrePrecision, PreDirection, fWidth, fHeight)
        Return RoundedBy(fWidth * fHeight, PostPrecision, PostDirection)
    End Function

    ''' <summary>The united inches of the dimension set (SharedLibrary's width plus height), its sizes and the sum rounded as CalculateArea rounds them.</summary>
    Protected Function CalculateUnitedInch(ByVal SourceUnit As AWindow, ByVal SourceGlass As Glass, ByVal DimensionSet As DimensionSets, Optional ByVal PrePrecision As Single = 0, Optional ByVal PreDirection As RoundingDirections = RoundingDirections.None, Optional ByVal PostPrecision As Single = 0, Optional ByVal PostDirection As RoundingDirections = RoundingDirections.None, Optional ByVal SourceWindowset As AWindowset = Nothing) As Single
        Dim fWidth, fHeight As Single
        SizeOf(SourceUnit, SourceGlass, SourceWindowset, DimensionSet, PrePrecision, PreDirection, fWidth, fHeight)
        Return RoundedBy(CSng(SharedLibrary.MathHelpers.CalculateUnitedInch(fWidth, fHeight)), PostPrecision, PostDirection)
    End Function

    ''' <summary>The diagonal of the dimension set (SharedLibrary's hypotenuse of its width and height), its sizes and the diagonal rounded as CalculateArea rounds them.</summary>
    Protected Function CalculateDiagonal(ByVal SourceUnit As AWindow, ByVal SourceGlass As Glass, ByVal DimensionSet As DimensionSets, Optional ByVal PrePrecision As Single = 0, Optional ByVal PreDirection As RoundingDirections = RoundingDirections.None, Optional ByVal PostPrecision As Single = 0, Optional ByVal PostDirection As RoundingDirections = RoundingDirections.None, Optional ByVal SourceWindowset As AWindowset = Nothing) As Single
        Dim fWidth, fHeight As Single
        SizeOf(SourceUnit, SourceGlass, SourceWindowset, DimensionSet, PrePrecision, PreDirection, fWidth, fHeight)
        Return RoundedBy(CSng(SharedLibrary.MathHelpers.SolvePythagorian(fWidth, fHeight, Double.Epsilon)), PostPrecision, PostDirection)
    End Function

    ''' <summary>A window set's calculation, as the generator writes it for a window set's price modifier: the window set, its dimension set, the pre-rounding and the post-rounding.</summary>
    Public Class WindowsetPricingCalculationParams
        Public Sub New(ByVal SourceWindowset As AWindowset, ByVal DimensionSet As DimensionSets, ByVal PrePrecision As Single, ByVal PreDirection As RoundingDirections, ByVal PostPrecision As Single, ByVal PostDirection As RoundingDirections)
            Windowset = SourceWindowset : Me.DimensionSet = DimensionSet : Me.PrePrecision = PrePrecision : Me.PreDirection = PreDirection
            Me.PostPrecision = PostPrecision : Me.PostDirection = PostDirection
        End Sub
        Public ReadOnly Property Windowset As AWindowset
        Public ReadOnly Property DimensionSet As DimensionSets
        Public ReadOnly Property PrePrecision As Single
        Public ReadOnly Property PreDirection As RoundingDirections
        Public ReadOnly Property PostPrecision As Single
        Public ReadOnly Property PostDirection As RoundingDirections
    End Class

    ''' <summary>The area, united inches or diagonal of the window set's dimension set, as a unit's.</summary>
    Protected Function CalculateArea(ByVal Params As WindowsetPricingCalculationParams) As Single
        Return CalculateArea(Nothing, Nothing, Params.DimensionSet, Params.PrePrecision, Params.PreDirection, Params.PostPrecision, Params.PostDirection, Params.Windowset)
    End Function
    Protected Function CalculateUnitedInch(ByVal Params As WindowsetPricingCalculationParams) As Single
        Return CalculateUnitedInch(Nothing, Nothing, Params.DimensionSet, Params.PrePrecision, Params.PreDirection, Params.PostPrecision, Params.PostDirection, Params.Windowset)
    End Function
    Protected Function CalculateDiagonal(ByVal Params As WindowsetPricingCalculationParams) As Single
        Return CalculateDiagonal(Nothing, Nothing, Params.DimensionSet, Params.PrePrecision, Params.PreDirection, Params.PostPrecision, Params.PostDirection, Params.Windowset)
    End Function

    ''' <summary>
    ''' The width and height of the dimension set, each rounded to the pre-rounding precision in its direction:
    ''' the overall rough opening's and the overall unit's are the common's "Overall Dimensions" questions (as
    ''' the description reads them, the unit's the overall frame's), the window group's its width and height
    ''' dimensions, the window set's its size (of the unit's window set for a unit), the sub-unit's its own;
    ''' others are the glass's, the unit's when no glass is given, the window set's when neither is. A size
    ''' the common or the group doesn't hold is 0.
    ''' </summary>
    Private Sub SizeOf(ByVal SourceUnit As AWindow, ByVal SourceGlass As Glass, ByVal SourceWindowset As AWindowset, ByVal DimensionSet As DimensionSets, ByVal PrePrecision As Single, ByVal PreDirection As RoundingDirections, ByRef Width As Single, ByRef Height As Single)
        Dim oUnit As AWindow = SourceUnit?.GetMainWindow()
        If SourceWindowset Is Nothing AndAlso oUnit IsNot Nothing Then SourceWindowset = oUnit.ParentWindowset
        Select Case DimensionSet
            Case DimensionSets.OverallRoughOpening, DimensionSets.OverallUnit
                Dim sOverall As String = If(DimensionSet = DimensionSets.OverallUnit, "Overall Frame ", "Overall Rough Opening ")
                Dim oOverall As QuestionGroup = m_Common.WrappingQuestionGroups?("Overall Dimensions")
                Width = If(oOverall?.Questions(sOverall & "Width")?.CurrentFloatValue, 0) : Height = If(oOverall?.Questions(sOverall & "Height")?.CurrentFloatValue, 0)
            Case DimensionSets.WindowGroup
                Dim oGroup As AWindowGroup = If(SourceWindowset IsNot Nothing, SourceWindowset.ParentWindowGroup, m_Common.GetWindowGroup())
                Width = If(oGroup?.GetWidth(), 0) : Height = If(oGroup?.GetHeight(), 0)
            Case DimensionSets.WindowSet
                Width = SourceWindowset.Width : Height = SourceWindowset.Height
            Case Else
                If SourceGlass IsNot Nothing AndAlso DimensionSet <> DimensionSets.SubUnit Then
                    Width = SourceGlass.Width : Height = SourceGlass.Height
                ElseIf SourceUnit IsNot Nothing Then
                    Width = SourceUnit.Width : Height = SourceUnit.Height
                ElseIf SourceWindowset IsNot Nothing Then
                    Width = SourceWindowset.Width : Height = SourceWindowset.Height
                End If
        End Select
        Width = RoundedBy(Width, PrePrecision, PreDirection) : Height = RoundedBy(Height, PrePrecision, PreDirection)
    End Sub

    ''' <summary>The width and height of the common's window group (0 outside a group), as the generator writes the window group's standard pricing variables.</summary>
    Protected Function GetWindowGroupWidth() As Single
        Return If(m_Common.GetWindowGroup()?.GetWidth(), 0)
    End Function
    Protected Function GetWindowGroupHeight() As Single
        Return If(m_Common.GetWindowGroup()?.GetHeight(), 0)
    End Function

    ''' <summary>The value rounded to the precision in the direction (Round); a precision of 0 or the direction None leaves it.</summary>
    Private Shared Function RoundedBy(ByVal Value As Single, ByVal Precision As Single, ByVal Direction As RoundingDirections) As Single
        If Precision <= 0 OrElse Direction = RoundingDirections.None Then Return Value
        Return CSng(Round(Value, Precision, Direction))
    End Function

    ''' <summary>
    ''' Prices the common object's units: the common is kept for the rules, then RunPricing runs.
    ''' </summary>
    Public Sub Pricing(ByVal SourceCommon As AVSACommon)
        m_Common = SourceCommon
        RunPricing()
    End Sub

    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomPricingConditionParam) As Boolean
        Return False
    End Function
    Protected Overridable Function CustomValue(ByVal FunctionName As String, ByVal Params As CustomPricingValueParam) As Single
        Return 0
    End Function
    ''' <summary>
    ''' The price modifiers of every container, added up by name in the order first met, as the
    ''' common's pricing modifiers (the configurator's dealer price is their sum; their values
    ''' in the machine's culture, as the client discounts read them): a temporary
    ''' modifier (the second value the generator writes for it) or one no rule set is left out.
    ''' </summary>
    Protected Overridable Sub CopyPriceModsToCommon()
        Dim lContainers As New List(Of PriceModContainer)
        For Each oUnit As PriceModContainer In m_lUnitPriceMods
            lContainers.Add(oUnit)
            For Each lSubUnits As List(Of PriceModContainer) In oUnit.lSubUnits.Values
                lContainers.AddRange(lSubUnits)
            Next
        Next
        lContainers.AddRange(m_lMullPriceMods)
        lContainers.AddRange(m_lWindowsetPriceMods)
        lContainers.Add(m_CommonPriceMods)
        Dim lTotals As New List(Of ScriptPriceMod)
        For Each oContainer As PriceModContainer In lContainers
            For Each oMod As ScriptPriceMod In oContainer.lPriceMods
                If oMod Is Nothing OrElse oMod.Temporary OrElse Not oMod.IsSet Then Continue For
                Dim oTotal As ScriptPriceMod = lTotals.Find(Function(t) t.Name = oMod.Name)
                If oTotal Is Nothing Then
                    oTotal = New ScriptPriceMod(oMod.Name, False, oMod.ID, Single.MinValue, Single.MaxValue, 0, oMod.Description, oMod.Category, oMod.Note)
                    lTotals.Add(oTotal)
                End If
                oTotal.Value += oMod.Value
            Next
        Next
        m_Common.PricingModifiers.Clear()
        For Each oTotal As ScriptPriceMod In lTotals
            m_Common.PricingModifiers.Add(New NameValue.clsNameValueVisible(oTotal.Name, oTotal.Value.ToString(), True))
        Next
    End Sub

    ''' <summary>Runs the rules of the price book: the script's GeneratePriceMods_PB&lt;book&gt;, when it has one.</summary>
    Protected Overridable Sub GeneratePriceMods()
        RunPriceBookMethod("GeneratePriceMods_PB")
    End Sub

    ''' <summary>
    ''' The quote's price book, switched while the book's ChoosePriceBook_PB&lt;book&gt; names another one
    ''' not yet chosen; a container of price modifiers for each unit, mull and window set of the common
    ''' (and for each window set the list of its units' containers),
    ''' given the book's modifiers by its SetupPriceRules_PB&lt;book&gt;; then the book's rules, and the
    ''' modifiers copied to the common.
    ''' </summary>
    Protected Overridable Sub RunPricing()
        PricingHistory.Clear()
        m_iPriceBookID = CSSharedFunctions.GetPriceBookID(m_Common.LibraryObject)
        Dim lChosen As New List(Of Integer)
        Do While Not lChosen.Contains(m_iPriceBookID)
            lChosen.Add(m_iPriceBookID)
            Dim oChosen As Object = RunPriceBookMethod("ChoosePriceBook_PB")
            If oChosen IsNot Nothing Then m_iPriceBookID = CInt(oChosen)
        Loop
        m_lUnitPriceMods.Clear()
        For Each oWindow As AWindow In m_Common.Windows
            m_lUnitPriceMods.Add(New PriceModContainer With {.ContainingUnit = oWindow})
        Next
        m_lMullPriceMods.Clear()
        For Each oMull As Mull In m_Common.Mulls
            m_lMullPriceMods.Add(New PriceModContainer With {.ContainingMull = oMull})
        Next
        m_lWindowsetPriceMods.Clear()
        For Each oWindowset As AWindowset In m_Common.WindowSets
            m_lWindowsetPriceMods.Add(New PriceModContainer With {.ContainingWindowset = oWindowset})
        Next
        m_lWindowsetUnitPriceMods.Clear()
        For Each oWindowset As AWindowset In m_Common.WindowSets
            Dim lUnits As New PriceModContainerList
            lUnits.AddRange(m_lUnitPriceMods.Where(Function(u) oWindowset.Windows.Contains(u.ContainingUnit)))
            m_lWindowsetUnitPriceMods.Add(lUnits)
        Next
        m_CommonPriceMods = New PriceModContainer
        RunPriceBookMethod("SetupPriceRules_PB")
        GeneratePriceMods()
        CopyPriceModsToCommon()
    End Sub

    ''' <summary>Runs the script's public method of that name and the price book's ID; Nothing when there is none.</summary>
    Private Function RunPriceBookMethod(ByVal MethodPrefix As String) As Object
        Dim oMethod As Reflection.MethodInfo = [GetType]().GetMethod(MethodPrefix & m_iPriceBookID.ToString(), Type.EmptyTypes)
        If oMethod Is Nothing Then Return Nothing
        Return oMethod.Invoke(Me, Nothing)
    End Function
End Class
