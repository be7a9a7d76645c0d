Imports System.Collections.Generic

''' <summary>
''' Data structure used to hold the critical details for a Extender Points of Collision
''' </summary>
''' <remarks></remarks>
Public Structure ExtendedPointDetails

#Region "  Instance Variables  "

    Public SourcePoint As PointD
    Public LinkedComponents As List(Of PolygonComponentParing)
    Public IsVertex As Boolean
    Public IsIntersectionPoint As Boolean
    Public IsForeignPoint As Boolean
    Public IsSharedVertex As Boolean

#End Region

#Region "  Constructors  "

    ''' <summary>
    ''' For creating the initial pair
    ''' </summary>
    ''' <param name="NewSourcePoint"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewSourcePoint As PointD)
        SourcePoint = NewSourcePoint
        ' Each instance gets its own empty list here; a structure made without this
        ' constructor holds Nothing in LinkedComponents.
        LinkedComponents = New List(Of PolygonComponentParing)
        ' All four flags start false; callers set the ones that apply.
        IsVertex = False
        IsIntersectionPoint = False
        IsForeignPoint = False
        IsSharedVertex = False

    End Sub

#End Region

End Structure
