Imports System.Collections.Generic


''' <summary>
''' Point Components Paring
''' </summary>
''' <remarks></remarks>
Public Structure PointComponentsParing

#Region "  Variables  "

    Public SourcePoint As PointD
    Public Components As List(Of IComponent)

#End Region

#Region "  Constructor  "

    ''' <summary>
    ''' Source point to components
    ''' </summary>
    ''' <param name="NewSourcePoint"></param>
    ''' <param name="NewComponents"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewSourcePoint As PointD, ByVal NewComponents As List(Of IComponent))
        SourcePoint = NewSourcePoint
        ' The list is stored as given, not copied, so later changes by the caller show here,
        ' and Nothing is accepted.
        Components = NewComponents
    End Sub

#End Region

End Structure
