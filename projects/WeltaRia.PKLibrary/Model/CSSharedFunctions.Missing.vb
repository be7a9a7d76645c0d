' Members CSSharedFunctions calls and no project holds, written from their callers.

Partial Public Class CSSharedFunctions

    ''' <summary>
    ''' Whether a unit needs a drawing (CC_IsDrawingRequired). No project holds the rule, so it stays
    ''' plain: no unit asks for one.
    ''' </summary>
    Private Shared Function DrawingRequired(ByVal oWindow As Window) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The time a user stamp or a bill's creation date carries (UserTimeStamp, the bill of
    ''' materials): this machine's local time, else universal time moved by the offset given; the
    ''' label the caller appends is left as it is.
    ''' </summary>
    Public Shared Function GetDateTime(ByVal oLibrary As AVSALibrary, ByVal UseLocalTime As Boolean, ByRef Label As String, ByVal TimeZone As TimeSpan) As Date
        If UseLocalTime Then Return Date.Now
        Return Date.UtcNow.Add(TimeZone)
    End Function

    ''' <summary>The sub-units of that name (FindSubUnits), as the routings ask a unit's glass.</summary>
    Public Shared Function GetSubUnits(ByVal window As AWindow, ByVal name As String) As List(Of AWindow)
        Return FindSubUnits(window, name)
    End Function

    ''' <summary>A unit's custom string with no common (the routings ask the window's product name so).</summary>
    Public Shared Function CustomString(ByVal FunctionName As String, ByVal oWindow As AWindow) As String
        Return CustomString(FunctionName, Nothing, oWindow)
    End Function

    ''' <summary>
    ''' A question's attribute on a unit: the back-end value of its current answer (as
    ''' GetQuestionCurrentBackEndValue reads it), "" when the group or question is missing.
    ''' </summary>
    Public Shared Function CC_GetQuestionAttributeFromWindow(ByVal oWindow As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False) As String
        Return GetQuestionCurrentBackEndValue(oWindow, strQG, strQ, bCheckVisiblity)
    End Function

    ''' <summary>A roll forming unit: its windowset's name says so, as the other product checks read it.</summary>
    Public Shared Function CC_IsRollforming(ByVal oWindow As Window) As Boolean
        Return oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Rollforming")
    End Function

    ''' <summary>An Ixvenex unit: its windowset's name says so, as the other product checks read it.</summary>
    Public Shared Function CC_IsIxvenex(ByVal oWindow As Window) As Boolean
        Return oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Ixvenex")
    End Function

    ''' <summary>An entry door unit: its windowset's name says so, as the other product checks read it.</summary>
    Public Shared Function CC_IsEntryDoor(ByVal oWindow As Window) As Boolean
        Return oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Entry Door")
    End Function

    ''' <summary>A hardware subdock unit: its windowset's name says so, as the other product checks read it.</summary>
    Public Shared Function CC_IsHardwareSubdock(ByVal oWindow As Window) As Boolean
        Return oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Subdock")
    End Function

    ''' <summary>A unit made at the Fenvalor plant: its manufacturing location answer, as the bill of materials reads Manawa's.</summary>
    Public Shared Function CC_IsFenvalor(ByVal oWindow As Window) As Boolean
        Return GetQuestionCurrentBackEndValue(oWindow, "Internal Use", "Manufacturing Location", True, "") = "Fenvalor"
    End Function

    ''' <summary>
    ''' Whether a unit runs the Zenririx bill of materials: its root unit's windowset's name says so,
    ''' as CC_RunFentechBOM reads the root unit and the other product checks the windowset's name.
    ''' </summary>
    Public Shared Function CC_RunZenririxBOM(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim vParent As Window = oWindow
        Do While vParent.ParentWindow IsNot Nothing
            vParent = vParent.ParentWindow
        Loop
        Return vParent.ParentWindowset IsNot Nothing AndAlso vParent.ParentWindowset.Name.Contains("Zenririx")
    End Function

    ''' <summary>A wood/metal hardware subdock unit: a subdock whose windowset's name says Wood/Metal.</summary>
    Public Shared Function CC_IsHardwareSubdockWoodMetal(ByVal oWindow As Window) As Boolean
        Return CC_IsHardwareSubdock(oWindow) AndAlso oWindow.ParentWindowset.Name.Contains("Wood/Metal")
    End Function

End Class

''' <summary>The sub-unit names FindSubUnits is given by kind.</summary>
Public Class CASUnitTypes
    Public Const Glass As String = "Glass"
End Class

''' <summary>What SharedLibrary.GenerateFrameGroups groups: a window group's units joined by mulls of these types.</summary>
Public Class GenerateFrameGroupsParam
    Public Property WindowGroup As AWindowGroup
    Public Property MullTypes As List(Of MullTypes)
    ''' <summary>When set, only mulls whose selected option has this backend name join units.</summary>
    Public Property MullOptionType As String = ""
    Public Property GenerateOuterSegments As Boolean

    Public Sub New(ByVal WindowGroup As AWindowGroup, ByVal MullTypes As List(Of MullTypes))
        Me.WindowGroup = WindowGroup
        Me.MullTypes = MullTypes
    End Sub
End Class

Partial Public Class SharedLibrary

    ''' <summary>
    ''' The frame groups of a window group: units joined (directly or through others) by a mull of
    ''' one of the given types (a window set's, or the group's between its window sets), and of the
    ''' given option when one is named, share a group; every other unit stands in a group of its own. Groups come in the order of their first unit.
    ''' </summary>
    Public Shared Function GenerateFrameGroups(ByVal Params As GenerateFrameGroupsParam) As FrameGroupCollection
        Dim groups As New FrameGroupCollection
        If Params Is Nothing OrElse Params.WindowGroup Is Nothing Then Return groups
        Dim groupOf As New Dictionary(Of AWindow, FrameGroup)
        For Each oWindow As AWindow In Params.WindowGroup.GetAllWindows()
            Dim fg As New FrameGroup
            fg.WIDs.Add(oWindow)
            groupOf(oWindow) = fg
            groups.Add(fg)
        Next
        For Each oMulls As MullList In Params.WindowGroup.WindowSets.Cast(Of AWindowset)().Select(Function(ws) ws.mulls).Concat({Params.WindowGroup.mulls})
            For Each oMull As Mull In oMulls
                If Params.MullTypes IsNot Nothing AndAlso Not Params.MullTypes.Contains(oMull.MullType) Then Continue For
                If Not String.IsNullOrEmpty(Params.MullOptionType) AndAlso (oMull.SelectedMullOption Is Nothing OrElse oMull.SelectedMullOption.BackendName <> Params.MullOptionType) Then Continue For
                Dim joined As New List(Of AWindow)
                For Each side As WindowList In New WindowList() {oMull.LeftWindows, oMull.RightWindows, oMull.TopWindows, oMull.BottomWindows}
                    For Each oWindow As AWindow In side
                        If groupOf.ContainsKey(oWindow) Then joined.Add(oWindow)
                    Next
                Next
                If joined.Count = 0 Then Continue For
                Dim target As FrameGroup = groupOf(joined(0))
                For Each oWindow As AWindow In joined
                    Dim other As FrameGroup = groupOf(oWindow)
                    If other Is target Then Continue For
                    For Each moved As AWindow In other.WIDs
                        target.WIDs.Add(moved)
                        groupOf(moved) = target
                    Next
                    For Each moved As Mull In other.Mulls
                        target.Mulls.Add(moved)
                    Next
                    groups.Remove(other)
                Next
                If Not target.Mulls.Contains(oMull) Then target.Mulls.Add(oMull)
            Next
        Next
        If Params.GenerateOuterSegments Then
            For Each fg As FrameGroup In groups
                fg.OuterSegments = CalcComLengthHelpers.GetOuterSegments(fg.WIDs)
            Next
        End If
        Return groups
    End Function

End Class

Partial Public MustInherit Class AAdvacnedDrawingParametric

    ''' <summary>True when the shape has components and each one starts where the one before it (the last, for the first) ends.</summary>
    Public ReadOnly Property IsClosedShape As Boolean
        Get
            If Components Is Nothing OrElse Components.Count = 0 Then Return False
            For I As Integer = 0 To Components.Count - 1
                Dim previous As IComponent = Components(If(I = 0, Components.Count - 1, I - 1))
                Dim current As IComponent = Components(I)
                If Math.Abs(current.StartPoint.X - previous.EndPoint.X) > NonCS_CommonConstants.GenericLineTolerance OrElse
                   Math.Abs(current.StartPoint.Y - previous.EndPoint.Y) > NonCS_CommonConstants.GenericLineTolerance Then Return False
            Next
            Return True
        End Get
    End Property


    ''' <summary>Fills the shape from the units listed: one unit as GenerateFromWindow, several as the rectangle around them.</summary>
    Public Sub GenerateFromWindowlist(ByVal SourceWindows As List(Of AWindow))
        If SourceWindows Is Nothing OrElse SourceWindows.Count = 0 Then Return
        GenerateFromWindow(SourceWindows(0))
        If SourceWindows.Count = 1 Then Return
        Dim Left As Single = SourceWindows.Min(Function(w) w.StartX)
        Dim Bottom As Single = SourceWindows.Min(Function(w) w.StartY)
        StartX = Left
        StartY = Bottom
        Width = SourceWindows.Max(Function(w) w.StartX + w.Width) - Left
        Height = SourceWindows.Max(Function(w) w.StartY + w.Height) - Bottom
    End Sub
End Class

''' <summary>The cut angles of a radius segment and whether a straight cut is obtuse, which the BOM's cut angles read.</summary>
Partial Public Structure CompSegment
    Dim RadiusStartCutAngle As Double
    Dim RadiusEndCutAngle As Double
    Dim StartCutAngleObtuse As Boolean
    Dim EndCutAngleObtuse As Boolean
End Structure

''' <summary>The tenon offsets of the frame's sides.</summary>
Partial Public Structure CompSettings
    Dim TenonSillO As Single
    Dim TenonLeftSideO As Single
    Dim TenonRightSideO As Single
    Dim TenonHeadO As Single
End Structure
