' Prices mulls through name-based dispatch to shared pricing helpers, and decides whether a mull
' is the first flush mull in its sub-mull group. The decision finds a window touching the mull,
' takes that window's sub-mull group, and scans the group's mulls in order. It records the first
' perpendicular "Flush Mull" of width up to 72 and the first one wider than 72, then compares
' visual indicators against the mull being checked.
Imports System.Math
Imports WeltaRia.PKLibrary.VSAPKLibrary.GR2Type
Imports ZALDETIA.Shared.Utility
Imports WeltaRia
Imports System.Runtime
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports WeltaRia.PKLibrary.PK1.ProductKit
Imports System.Web.UI
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' When the name matches none of the cases, or the mull is Nothing, control reaches End
    ''' Function, so the result is the default 0 and FunctionFound keeps the caller's value.
    ''' </summary>
    Public Function CustomMullValue(ByVal FunctionName As String, ByVal oCommon As WeltaRia.VSACommon, ByVal oMull As WeltaRia.Mull, ByRef FunctionFound As Boolean) As Single
        Select Case FunctionName
            Case "GetVerticalMullPricing"
                If Not oMull Is Nothing Then
                    FunctionFound = True
                    Dim mullDirection As String = "Vertical"
                    Return CalculateMullChargePrice(oCommon, oMull, mullDirection)
                End If
            Case "GetHorizontalMullPricing"
                If Not oMull Is Nothing Then
                    FunctionFound = True
                    Dim mullDirection As String = "Horizontal"
                    Return CalculateMullChargePrice(oCommon, oMull, mullDirection)
                End If
            Case "ReturnBowOversizedPostPrice"
                If Not oMull Is Nothing Then
                    FunctionFound = True
                    Return BowOversizedPostPrice(oCommon, oMull)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Returns True only when oMull has the same VisualIndicator as the chosen first flush mull of
    ''' its group, and False in every other case.
    ''' </summary>
    Private Function IsFirstForgentFlushMull(ByVal oCommon As WeltaRia.VSACommon, ByVal oMull As WeltaRia.Mull) As Boolean
        Dim returnbool As Boolean = False
        Dim window As WeltaRia.Window = Nothing
        Dim SMG As MullHelpers.SubMullGroup
        Dim m As WeltaRia.Mull
        Dim LargestFlushMull As WeltaRia.Mull
        Dim SmallestFlushMull As WeltaRia.Mull
        SmallestFlushMull = Nothing
        LargestFlushMull = Nothing
        m = Nothing

        'first get the submullgroup of the current mull
        If oMull.TopWindows.Count > 0 Then
            window = (CType(oMull.TopWindows(0), WeltaRia.Window))
        ElseIf oMull.BottomWindows.Count > 0 Then
            window = (CType(oMull.BottomWindows(0), WeltaRia.Window))
        ElseIf oMull.LeftWindows.Count > 0 Then
            window = (CType(oMull.LeftWindows(0), WeltaRia.Window))
        ElseIf oMull.RightWindows.Count > 0 Then
            window = (CType(oMull.RightWindows(0), WeltaRia.Window))
        End If
        If Not window Is Nothing Then
            SMG = MullHelpers.GetSMGFromWindow(window)
            If Not SMG.Mulls Is Nothing AndAlso SMG.Mulls.Count > 0 Then
                For Each m In SMG.Mulls
                    If m.MullType = WeltaRia.MullTypes.Perpendicular AndAlso Not m.SelectedMullOption Is Nothing AndAlso m.SelectedMullOption.BackendName = "Flush Mull" Then
                        ' Each slot keeps only its first match. For flush widths 80, 60, 50 in
                        ' that order, Largest is 80 and Smallest is 60, while 50 fits neither
                        ' branch and is ignored.
                        If m.Width <= 72 And SmallestFlushMull Is Nothing Then
                            'find first small width flush mull
                            SmallestFlushMull = m
                        ElseIf m.Width > 72 And LargestFlushMull Is Nothing Then
                            'find first large one
                            LargestFlushMull = m
                        End If
                    End If
                Next
            End If
            ' A narrow flush mull takes precedence. With the 80/60 example, the 80-wide mull gets
            ' False because a 60-wide one exists.
            If Not SmallestFlushMull Is Nothing Then
                'if there is a smaller width flush mull
                If SmallestFlushMull.VisualIndicator = oMull.VisualIndicator Then
                    'if searching mull is smaller first
                    returnbool = True
                    'label smaller mull as first
                Else
                    'do not label larger first in bunch
                    returnbool = False
                End If
            ElseIf Not LargestFlushMull Is Nothing Then
                'if there are no smaller flush mulls, check against larger ones
                If LargestFlushMull.VisualIndicator = oMull.VisualIndicator Then
                    returnbool = True
                End If
            End If
        End If
        Return returnbool
    End Function

End Class
