' Computes where one kind of steel mull detail (the steel itself, a tack hole, a mull hole, a pin
' hole or an end slot) sits across the mull, as a Single. It first asks the per-window helper for
' each window's steel offset. It gives up with -999 unless all windows agree and one of the
' all-same-line flags is set. The chosen detail is then read either from the window on a surface
' list that spans the given position along the mull, or from all windows when they must agree.
' Except for "Offset", a found value is returned relative to the shared steel offset, and -999
' means no single location.
Imports System.Data.SqlClient
Imports WeltaRia.CommonLibrary.ModuleDerivedConnProps
Imports WeltaRia.CommonLibrary.CommonConstants
Imports WeltaRia.CommonLibrary.CommonSQLStatements
Imports WeltaRia.CommonLibrary.ModuleSharedFunctions
Imports WeltaRia.CommonLibrary.ModuleMath
Imports WeltaRia.WindowClassLibrary

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary

    Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation(ByVal DV As Milenix_SteelMullDetails_Variables, ByVal sYLocation As Single, ByVal strWhichDetail As String) As Single
        ' -999 is the sentinel for no usable location, and every path that finds nothing leaves it
        ' in place.
        WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = -999.0F
        Dim IsValidLocation As Boolean = True

        ' Seeded with the sentinel, so an empty window list leaves it at -999 and "Offset" then
        ' returns -999.
        Dim dFirstWindowOffset As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation
        Dim dSteelOffset As Single

        ' Every window must report the same steel offset; a -999 from any window or a mismatch
        ' ends the scan, e.g. offsets 1.5, 1.5, 1.75 fail on the third window.
        For i As Integer = 0 To DV.oWList_All.Count - 1
            dSteelOffset = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, DV.oWList_All(i)).SteelOffset

            If i = 0 Then dFirstWindowOffset = dSteelOffset
            If dSteelOffset = -999.0F OrElse Not SinglesAreEqual(dFirstWindowOffset, dSteelOffset) Then
                IsValidLocation = False
                Exit For
            End If
        Next
        ' Even with matching offsets, a location is only given when at least one of these flags is
        ' set.
        If Not (DV.SMG_bIsAllTrueVL Or DV.SMG_bIsAllVLComp Or DV.SMG_bIsAllUltra Or DV.SMG_bIsAllClassic Or DV.SMG_bIsAllHeritage) Then
            IsValidLocation = False
        End If

        'If they are all the same, we can grab the detail that we want
        If IsValidLocation = False Then Exit Function

        Select Case strWhichDetail
            Case "Offset"
                ' Return bypasses the final subtraction, so this is the raw shared steel offset
                ' rather than a relative one.
                Return dFirstWindowOffset
            Case "Tack"
                ' When the countersink flag is False the tack hole is read from a Surface A
                ' window, otherwise from a Surface B window; if no window spans the position the
                ' sentinel remains.
                If Not DV.bIsTackCountersinkOnSurfaceA Then
                    If DV.oWList_SurfaceA IsNot Nothing Then
                        For Each oWindow As AWindow In DV.oWList_SurfaceA
                            ' AndAlso binds tighter than OrElse, so this reads as (vertical mull
                            ' and StartY < position < EndY) or (horizontal mull and StartX <
                            ' position < EndX). For horizontal mulls sYLocation is compared with X
                            ' bounds. The bounds are strict, so a position exactly on a window
                            ' edge matches nothing, and the first match wins.
                            If DV.oMull.MullOrientation = MullOrientations.Vertical AndAlso oWindow.StartY < sYLocation AndAlso oWindow.EndY > sYLocation _
                                OrElse DV.oMull.MullOrientation = MullOrientations.Horizontal AndAlso oWindow.StartX < sYLocation AndAlso oWindow.EndX > sYLocation Then
                                WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, oWindow).TackHoleOffset
                                Exit For
                            End If
                        Next
                    End If
                Else
                    If DV.oWList_SurfaceB IsNot Nothing Then
                        For Each oWindow As AWindow In DV.oWList_SurfaceB
                            If DV.oMull.MullOrientation = MullOrientations.Vertical AndAlso oWindow.StartY < sYLocation AndAlso oWindow.EndY > sYLocation _
                                OrElse DV.oMull.MullOrientation = MullOrientations.Horizontal AndAlso oWindow.StartX < sYLocation AndAlso oWindow.EndX > sYLocation Then
                                WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, oWindow).TackHoleOffset
                                Exit For
                            End If
                        Next
                    End If
                End If
            Case "Mull"
                'We need to see if the mull offset is the same on both sides or not... If they are the same, we will do 1 piece.
                'If they are different, we will do 2 pieces
                Dim dSurfaceAMullOffset As Single = -999.0F
                If DV.oWList_SurfaceA IsNot Nothing Then
                    For Each oWindow As AWindow In DV.oWList_SurfaceA
                        If DV.oMull.MullOrientation = MullOrientations.Vertical AndAlso oWindow.StartY < sYLocation AndAlso oWindow.EndY > sYLocation _
                            OrElse DV.oMull.MullOrientation = MullOrientations.Horizontal AndAlso oWindow.StartX < sYLocation AndAlso oWindow.EndX > sYLocation Then
                            dSurfaceAMullOffset = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, oWindow).MullHoleOffset
                            Exit For
                        End If
                    Next
                End If
                ' Stays -999 when Surface B is Nothing or none of its windows spans the position.
                Dim dSurfaceBMullOffset As Single = -999.0F
                If DV.oWList_SurfaceB IsNot Nothing Then
                    For Each oWindow As AWindow In DV.oWList_SurfaceB
                        If DV.oMull.MullOrientation = MullOrientations.Vertical AndAlso oWindow.StartY < sYLocation AndAlso oWindow.EndY > sYLocation _
                            OrElse DV.oMull.MullOrientation = MullOrientations.Horizontal AndAlso oWindow.StartX < sYLocation AndAlso oWindow.EndX > sYLocation Then
                            dSurfaceBMullOffset = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, oWindow).MullHoleOffset
                            Exit For
                        End If
                    Next
                End If

                ' A value is set only when both surfaces agree: 2.0 and 2.0 gives 2.0, while 2.0
                ' and 2.25 leaves -999. If neither surface has a spanning window, both stay -999
                ' and the result is still the sentinel.
                If SinglesAreEqual(dSurfaceAMullOffset, dSurfaceBMullOffset) Then
                    WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = dSurfaceAMullOffset
                End If
            Case "Pin"
                ' Applies the same all-windows agreement rule as the steel offset check, here to
                ' pin hole offsets, so any -999 or mismatch leaves the sentinel.
                Dim dPinOffset As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation
                For i As Integer = 0 To DV.oWList_All.Count - 1
                    Dim dPinOffsetTemp As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, DV.oWList_All(i)).PinHoleOffset
                    If i = 0 Then dPinOffset = dPinOffsetTemp
                    If dPinOffsetTemp = -999.0F OrElse Not SinglesAreEqual(dPinOffset, dPinOffsetTemp) Then
                        IsValidLocation = False
                        Exit For
                    End If
                Next

                If IsValidLocation Then WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = dPinOffset
            Case "Slot"
                Dim dSlotOffset As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation
                For i As Integer = 0 To DV.oWList_All.Count - 1
                    ' Applies the same agreement rule to end slot offsets.
                    Dim dSlotOffsetTemp As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(DV, DV.oWList_All(i)).EndSlotOffset
                    If i = 0 Then dSlotOffset = dSlotOffsetTemp
                    If dSlotOffsetTemp = -999.0F OrElse Not SinglesAreEqual(dSlotOffset, dSlotOffsetTemp) Then
                        IsValidLocation = False
                        Exit For
                    End If
                Next

                If IsValidLocation Then WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation = dSlotOffset
        End Select

        ' Turns a found detail into a distance from the shared steel offset, e.g. a pin hole at
        ' 4.0 with steel offset 1.5 returns 2.5. An unrecognised strWhichDetail arrives here still
        ' at -999 and is returned unchanged.
        If WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation <> -999.0F Then WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation -= dFirstWindowOffset
    End Function

End Class
