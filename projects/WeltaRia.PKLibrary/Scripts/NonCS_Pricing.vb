' The generic pricing base of the PK library's generated pricing scripts (GeneratedScript_Pricing), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. 
Public MustInherit Class NonCS_Pricing
    Inherits VSAPKLibrary

    ''' <summary>The kind of a price modifier.</summary>
    Public Enum ScriptPriceModCategory
        None
        Standard
        eSalesPricing
    End Enum

    ''' <summary>One price modifier of a unit, mull, window set or the order: its name, limits and amount.</summary>
    Public Class ScriptPriceMod
        Public Sub New(ByVal Name As String, ByVal Hidden As Boolean, ByVal ID As Integer, ByVal MinValue As Single, ByVal MaxValue As Single, ByVal SortOrder As Integer, ByVal Description As String, ByVal Category As ScriptPriceModCategory, ByVal Note As String)
            Me.Name = Name
            Me.Hidden = Hidden
            Me.ID = ID
            Me.MinValue = MinValue
            Me.MaxValue = MaxValue
            Me.SortOrder = SortOrder
            Me.Description = Description
            Me.Category = Category
            Me.Note = Note
        End Sub
        Public Property Name As String
        Public Property Hidden As Boolean
        Public Property ID As Integer
        Public Property MinValue As Single
        Public Property MaxValue As Single
        Public Property SortOrder As Integer
        Public Property Description As String
        Public Property Category As ScriptPriceModCategory
        Public Property Note As String
    End Class

    ''' <summary>The price modifiers of one priced object.</summary>
    Public Class ScriptPriceModList
        Inherits List(Of ScriptPriceMod)
        Public Sub New()
        End Sub
        Public Sub New(ByVal Capacity As Integer)
            MyBase.New(Capacity)
        End Sub
    End Class

    ''' <summary>A priced object (unit, mull, window set or the order) and its price modifiers.</summary>
    Public Class PriceModContainer
        Public Property lPriceMods As ScriptPriceModList
    End Class

    ''' <summary>The price modifiers a custom pricing condition is evaluated for, in a price book.</summary>
    Public Class CustomPricingConditionParam
        Public Sub New(ByVal PriceMods As PriceModContainer, ByVal PriceBookID As Integer)
            Me.PriceMods = PriceMods
            Me.PriceBookID = PriceBookID
        End Sub
        Public Property PriceMods As PriceModContainer
        Public Property PriceBookID As Integer
    End Class

    ''' <summary>The price modifiers a custom pricing value is computed for, in a price book.</summary>
    Public Class CustomPricingValueParam
        Public Sub New(ByVal PriceMods As PriceModContainer, ByVal PriceBookID As Integer)
            Me.PriceMods = PriceMods
            Me.PriceBookID = PriceBookID
        End Sub
        Public Property PriceMods As PriceModContainer
        Public Property PriceBookID As Integer
    End Class

    ''' <summary>What a custom pricing function is run for.</summary>
    Public Class CustomPricingFunctionParam
    End Class

    ''' <summary>The dimension sets a price is looked up by.</summary>
    Public Enum DimensionSets
        None
    End Enum

    Protected m_Common As AVSACommon
    Protected m_iPriceBookID As Integer
    Protected m_lUnitPriceMods As New List(Of PriceModContainer)
    Protected m_lMullPriceMods As New List(Of PriceModContainer)
    Protected m_lWindowsetPriceMods As New List(Of PriceModContainer)
    Protected m_CommonPriceMods As New PriceModContainer

    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomPricingConditionParam) As Boolean
        Return False
    End Function
    Protected Overridable Function CustomValue(ByVal FunctionName As String, ByVal Params As CustomPricingValueParam) As Single
        Return 0
    End Function
    Protected Overridable Sub CopyPriceModsToCommon()
    End Sub
    Protected Overridable Sub GeneratePriceMods()
    End Sub
    Protected Overridable Sub RunPricing()
    End Sub
End Class
