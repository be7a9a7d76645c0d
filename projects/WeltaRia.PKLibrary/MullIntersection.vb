' Models the point where mulls between four neighbouring windows cross, and lets a list find a
' crossing by its upper windows. A MullIntersection holds the four surrounding windows and up to
' four mull slots: left and right horizontal, upper and lower vertical. FillMullsFromWindows fills
' any empty slot from the mulls shared by the two windows on either side of it. Which slots are
' filled then decides how GetOuterRectangle and GetInnerRectangle bound the gap between the
' windows. Windows and mulls are matched by reference identity.
Imports TormeVex
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Globals


''' <summary>
''' A generic list of intersections whose only addition is a lookup by upper window pair.
''' </summary>
Public Class MullIntersectionList
    Inherits System.Collections.Generic.List(Of MullIntersection)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal capacity As Int32)
        MyBase.New(capacity)
    End Sub
    Public Sub New(ByVal collection As System.Collections.Generic.IEnumerable(Of MullIntersection))
        MyBase.New(collection)
    End Sub

    ''' <summary>
    ''' Scans in list order and returns the first entry whose two upper windows are the same objects
    ''' as the arguments, or Nothing if none match. Lower windows are not compared, so two entries
    ''' with the same upper pair cannot be told apart here.
    ''' </summary>
    Public Function FindByUpperWindows(ByVal UpperLeftWindow As AWindow, ByVal UpperRightWindow As AWindow) As MullIntersection
        For Each currIntsxn As MullIntersection In Me
            If currIntsxn.UpperLeftWindow Is UpperLeftWindow And currIntsxn.UpperRightWindow Is UpperRightWindow Then
                Return currIntsxn
            End If
        Next
        Return Nothing
    End Function

End Class
''' <summary>
''' Windows and mulls are only referenced here, never created. Action and MullTypeForFill are stored
''' for callers and are read by no method of this class.
''' </summary>
Public Class MullIntersection

    ''' <summary>
    ''' Nothing means no mull has been found yet for that side. The same Mull object in both
    ''' horizontal slots, or in both vertical slots, means one mull runs straight through the
    ''' crossing.
    ''' </summary>
    Private m_LeftHMull As Mull
    Private m_RightHMull As Mull
    Private m_LowerVMull As Mull
    Private m_UpperVMull As Mull
    ''' <summary>
    ''' The four quadrant windows must be set before FillMullsFromWindows or the rectangle methods
    ''' run, because those methods read the windows' mull lists and edges.
    ''' </summary>
    Private m_UpperLeftWindow As AWindow
    Private m_UpperRightWindow As AWindow
    Private m_LowerRightWindow As AWindow
    Private m_LowerLeftWindow As AWindow
    Private m_eAction As MullIntersectionActions
    Private m_eFillType As MullTypes

#Region " Properties "
    Public Property Action() As MullIntersectionActions
        Get
            Return m_eAction
        End Get
        Set(ByVal Value As MullIntersectionActions)
            m_eAction = Value
        End Set
    End Property

    Public Property MullTypeForFill() As MullTypes
        Get
            Return m_eFillType
        End Get
        Set(ByVal Value As MullTypes)
            m_eFillType = Value
        End Set
    End Property

    Public Property LeftHMull() As Mull
        Get
            Return m_LeftHMull
        End Get
        Set(ByVal Value As Mull)
            m_LeftHMull = Value
        End Set
    End Property

    Public Property RightHMull() As Mull
        Get
            Return m_RightHMull
        End Get
        Set(ByVal Value As Mull)
            m_RightHMull = Value
        End Set
    End Property

    Public Property LowerVMull() As Mull
        Get
            Return m_LowerVMull
        End Get
        Set(ByVal Value As Mull)
            m_LowerVMull = Value
        End Set
    End Property

    Public Property UpperVMull() As Mull
        Get
            Return m_UpperVMull
        End Get
        Set(ByVal Value As Mull)
            m_UpperVMull = Value
        End Set
    End Property

    Public Property UpperLeftWindow() As AWindow
        Get
            Return m_UpperLeftWindow
        End Get
        Set(ByVal Value As AWindow)
            m_UpperLeftWindow = Value
        End Set
    End Property

    Public Property UpperRightWindow() As AWindow
        Get
            Return m_UpperRightWindow
        End Get
        Set(ByVal Value As AWindow)
            m_UpperRightWindow = Value
        End Set
    End Property

    Public Property LowerRightWindow() As AWindow
        Get
            Return m_LowerRightWindow
        End Get
        Set(ByVal Value As AWindow)
            m_LowerRightWindow = Value
        End Set
    End Property

    Public Property LowerLeftWindow() As AWindow
        Get
            Return m_LowerLeftWindow
        End Get
        Set(ByVal Value As AWindow)
            m_LowerLeftWindow = Value
        End Set
    End Property

#End Region

#Region " Functions "

    ''' <summary>
    ''' Checks slots in the order left, right, upper, lower and skips empty ones. A through mull
    ''' held in two slots appears twice, so a count of 2 may be a single mull.
    ''' </summary>
    Public Function GetMullsOfType(ByVal MullType As MullTypes) As MullList
        Dim mullsOfType As MullList = New MullList(4)
        If Not LeftHMull Is Nothing AndAlso LeftHMull.MullType = MullType Then
            mullsOfType.Add(LeftHMull)
        End If
        If Not RightHMull Is Nothing AndAlso RightHMull.MullType = MullType Then
            mullsOfType.Add(RightHMull)
        End If
        If Not UpperVMull Is Nothing AndAlso UpperVMull.MullType = MullType Then
            mullsOfType.Add(UpperVMull)
        End If
        If Not LowerVMull Is Nothing AndAlso LowerVMull.MullType = MullType Then
            mullsOfType.Add(LowerVMull)
        End If
        Return mullsOfType
    End Function

    ''' <summary>
    ''' Same walk as GetMullsOfType with the test reversed; empty slots are left out of both
    ''' results.
    ''' </summary>
    Public Function GetMullsNotOfType(ByVal MullType As MullTypes) As MullList
        Dim mullsOfType As MullList = New MullList(4)
        If Not LeftHMull Is Nothing AndAlso LeftHMull.MullType <> MullType Then
            mullsOfType.Add(LeftHMull)
        End If
        If Not RightHMull Is Nothing AndAlso RightHMull.MullType <> MullType Then
            mullsOfType.Add(RightHMull)
        End If
        If Not UpperVMull Is Nothing AndAlso UpperVMull.MullType <> MullType Then
            mullsOfType.Add(UpperVMull)
        End If
        If Not LowerVMull Is Nothing AndAlso LowerVMull.MullType <> MullType Then
            mullsOfType.Add(LowerVMull)
        End If
        Return mullsOfType
    End Function

    ''' <summary>
    ''' True when both slots hold the same object, including when both are still Nothing.
    ''' </summary>
    Public Function HMullContinues() As Boolean
        Return LeftHMull Is RightHMull
    End Function

    Public Function VMullContinues() As Boolean
        Return LowerVMull Is UpperVMull
    End Function

    ''' <summary>
    ''' Counts filled slots, not distinct mulls: a single through vertical mull fills two slots and
    ''' adds 2.
    ''' </summary>
    Public ReadOnly Property MullPropertyCount() As Int32
        Get
            Dim currResult As Int32 = 0
            If Not UpperVMull Is Nothing Then
                currResult += 1
            End If
            If Not LowerVMull Is Nothing Then
                currResult += 1
            End If
            If Not LeftHMull Is Nothing Then
                currResult += 1
            End If
            If Not RightHMull Is Nothing Then
                currResult += 1
            End If
            Return currResult
        End Get
    End Property

    ''' <summary>
    ''' Only empty slots are searched, so slots already set by a caller are kept. For each empty
    ''' slot, the candidates are the mulls that SetIntersection returns for the facing sides of the
    ''' two windows. The candidate with the extreme coordinate wins: lowest StartY above, highest
    ''' EndY below, highest EndX on the left, lowest StartX on the right.
    ''' </summary>
    Public Sub FillMullsFromWindows()
        ' When one window object spans both sides of the line, the slot stays Nothing. If both
        ' windows are Nothing, this test is also false and the slot is skipped.
        If UpperVMull Is Nothing AndAlso Not UpperLeftWindow Is UpperRightWindow Then
            Dim ulMulls As MullList = UpperLeftWindow.RightMulls.SetIntersection(UpperRightWindow.LeftMulls)
            ' A nonzero Count converts to True, so an empty intersection leaves the slot Nothing.
            If ulMulls.Count Then
                UpperVMull = ulMulls.Item(0)
                For j As Int32 = 1 To ulMulls.Count - 1
                    ' The strict < keeps the earlier candidate on ties, so list order breaks them.
                    If ulMulls(j).StartY < UpperVMull.StartY Then
                        UpperVMull = ulMulls(j)
                    End If
                Next
            End If
        End If

        If LowerVMull Is Nothing AndAlso Not LowerLeftWindow Is LowerRightWindow Then
            Dim llMulls As MullList = LowerLeftWindow.RightMulls.SetIntersection(LowerRightWindow.LeftMulls)
            If llMulls.Count Then
                LowerVMull = llMulls.Item(0)
                For j As Int32 = 1 To llMulls.Count - 1
                    If llMulls(j).EndY > LowerVMull.EndY Then
                        LowerVMull = llMulls(j)
                    End If
                Next
            End If
        End If

        ' Left horizontal slot: the lower-left window's top mulls are matched against the
        ' upper-left window's bottom mulls.
        If LeftHMull Is Nothing AndAlso Not LowerLeftWindow Is UpperLeftWindow Then
            Dim llMulls As MullList = LowerLeftWindow.TopMulls.SetIntersection(UpperLeftWindow.BottomMulls)
            If llMulls.Count Then
                LeftHMull = llMulls.Item(0)
                For j As Int32 = 1 To llMulls.Count - 1
                    If llMulls(j).EndX > LeftHMull.EndX Then
                        LeftHMull = llMulls(j)
                    End If
                Next
            End If
        End If

        ' Right horizontal slot, matched from the right-hand pair of windows.
        If RightHMull Is Nothing AndAlso Not LowerRightWindow Is UpperRightWindow Then
            Dim lrMulls As MullList = LowerRightWindow.TopMulls.SetIntersection(UpperRightWindow.BottomMulls)
            If lrMulls.Count Then
                RightHMull = lrMulls.Item(0)
                For j As Int32 = 1 To lrMulls.Count - 1
                    If lrMulls(j).StartX < RightHMull.StartX Then
                        RightHMull = lrMulls(j)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bounds the gap between the windows. On an axis where one mull slot is empty, only the window
    ''' pair on the other side is used; when both slots are filled, the wider extent is taken.
    ''' Example: left windows ending at x 10 and 12 and right windows starting at 13 and 14 give xL
    ''' 10 and xR 14.
    ''' </summary>
    Public Function GetOuterRectangle() As ZALDETIARectangleF
        Dim xL, xR As Single
        If UpperVMull Is Nothing Then
            xL = LowerLeftWindow.EndX
            xR = LowerRightWindow.StartX
        ElseIf LowerVMull Is Nothing Then
            xL = UpperLeftWindow.EndX
            xR = UpperRightWindow.StartX
        Else
            xL = Math.Min(LowerLeftWindow.EndX, UpperLeftWindow.EndX)
            xR = Math.Max(LowerRightWindow.StartX, UpperRightWindow.StartX)
        End If

        Dim yB, yT As Single
        ' If LeftHMull is missing, the right windows give the y range; if only RightHMull is
        ' missing, the left windows do; if both are missing, the right windows are used.
        If LeftHMull Is Nothing Then
            yB = LowerRightWindow.EndY
            yT = UpperRightWindow.StartY
        ElseIf RightHMull Is Nothing Then
            yB = LowerLeftWindow.EndY
            yT = UpperLeftWindow.StartY
        Else
            yB = Math.Min(LowerLeftWindow.EndY, LowerRightWindow.EndY)
            yT = Math.Max(UpperLeftWindow.StartY, UpperRightWindow.StartY)
        End If

        Return ZALDETIARectangleF.FromLBRT(xL, yB, xR, yT)
    End Function

    ''' <summary>
    ''' Needs all four slots filled and otherwise returns the outer rectangle. It starts from the
    ''' narrowest window gap, so the earlier example gives xL 12 and xR 13. Each axis may then be
    ''' replaced by a mull's own extent.
    ''' </summary>
    Public Function GetInnerRectangle() As ZALDETIARectangleF
        If UpperVMull Is Nothing Or LowerVMull Is Nothing Or LeftHMull Is Nothing Or RightHMull Is Nothing Then
            Return GetOuterRectangle()
        End If

        Dim xL As Single = Math.Max(LowerLeftWindow.EndX, UpperLeftWindow.EndX)
        Dim xR As Single = Math.Min(LowerRightWindow.StartX, UpperRightWindow.StartX)
        Dim yB As Single = Math.Max(LowerLeftWindow.EndY, LowerRightWindow.EndY)
        Dim yT As Single = Math.Min(UpperLeftWindow.StartY, UpperRightWindow.StartY)

        ' When the upper windows' StartY agree within five decimals, the x range becomes
        ' LowerVMull's StartX to EndX. Otherwise, when the lower windows' EndY agree, it becomes
        ' UpperVMull's range. Failing both, the window-based range stays.
        If GeneralMath.EqualWithinFiveDecimals(UpperLeftWindow.StartY, UpperRightWindow.StartY) Then
            If Not VMullContinues() Then
                If LessThanOrEqual(LowerVMull.StartX, UpperVMull.StartX) Then
                    LessThanOrEqual(UpperVMull.EndX, LowerVMull.EndX)
                End If
            End If
            xL = LowerVMull.StartX
            xR = LowerVMull.EndX
        ElseIf GeneralMath.EqualWithinFiveDecimals(LowerLeftWindow.EndY, LowerRightWindow.EndY) Then
            If Not VMullContinues() Then
                If LessThanOrEqual(UpperVMull.StartX, LowerVMull.StartX) Then
                    LessThanOrEqual(LowerVMull.EndX, UpperVMull.EndX)
                End If
            End If
            xL = UpperVMull.StartX
            xR = UpperVMull.EndX
        End If

        ' Likewise, the y range comes from RightHMull when the left windows' EndX agree, or else
        ' from LeftHMull when the right windows' StartX agree.
        If GeneralMath.EqualWithinFiveDecimals(LowerLeftWindow.EndX, UpperLeftWindow.EndX) Then
            If Not HMullContinues() Then
                If LessThanOrEqual(RightHMull.StartY, LeftHMull.StartY) Then
                    LessThanOrEqual(LeftHMull.EndY, RightHMull.EndY)
                End If
            End If
            yB = RightHMull.StartY
            yT = RightHMull.EndY
        ElseIf GeneralMath.EqualWithinFiveDecimals(LowerRightWindow.StartX, UpperRightWindow.StartX) Then
            If Not HMullContinues() Then
                If LessThanOrEqual(LeftHMull.StartY, RightHMull.StartY) Then
                    LessThanOrEqual(RightHMull.EndY, LeftHMull.EndY)
                End If
            End If
            yB = LeftHMull.StartY
            yT = LeftHMull.EndY
        End If

        Return ZALDETIARectangleF.FromLBRT(xL, yB, xR, yT)
    End Function

#End Region

    ''' <summary>
    ''' Arguments are narrowed to Single. The function also returns True when
    ''' EqualWithinFiveDecimals reports the two values equal, even if LeftVal is the larger one.
    ''' </summary>
    Private Function LessThanOrEqual(ByVal LeftVal As Single, ByVal RightVal As Single) As Boolean
        Return LeftVal <= RightVal OrElse GeneralMath.EqualWithinFiveDecimals(LeftVal, RightVal)
    End Function

End Class
