''' <summary>
''' Carries the state of one drawing pass: unit flags, attribute table numbers, product and shape
''' types, parametric settings, glass counts, parameter lists and collected error messages.
''' </summary>
Public Structure DrawingInformation

    'product unit
    Public DrawUnit As Boolean

    Public GlassOffsetAttrTable As Int32

    Public DLOOffsetAttrTable As Int32

    'product info
    Public ProductType As ProductTypes
    Public Shape As WindowTypes

#Region " Parametric Stuff "
    Public Operation As String
    Public ParametricName As String
    Public DeleteGlass As Boolean
    Public GrilleAppID As Int32
    Public GrillePatternID As Int32
#End Region


    Public GlassCount As Int32
    Public UnitWide As Int32
    Public CurrentUnitProcessing As Int32

    Public Parameters As ParametricParameterList
    ''' <summary>
    ''' The dictionary, glass lists and error collection are references, so copies of this structure
    ''' share them, and each stays Nothing until it is assigned.
    ''' </summary>
    Public UnitParameters As System.Collections.Generic.Dictionary(Of Integer, ParametricParameterList)

    Public CurrentUnitGlassList As GlassList
    Public FinalGlassList As GlassList

    Public HackedGlassCount As Int32

    Public DrawingErrors As System.Collections.Generic.ICollection(Of String)

End Structure
