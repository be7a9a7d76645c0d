' Computes quantities and offsets for frame and sash parts of a bill of materials. Two functions
' turn a length into a barb count through one step table. A core part offset routine starts each
' side at a shared base and shrinks it when units are mulled on either side of an axis, using a
' recursive walk of mulled neighbours to count them. A further function gives a fixed frame length
' addition for saw cuts.
Imports System.Runtime
Imports System.Data.OleDb

Imports WeltaRia
Imports ZALDETIA.StateObjects
Imports ZALDETIA.Language
Imports ZALDETIA.Services
Imports ZALDETIA.CatalogEntries
Imports ZALDETIA.CutListOptimizer
Imports ZALDETIA.ErrorHandling

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Cases are tested top down, so each length takes the first bound it fits: 40 falls under 54
    ''' and gives 4, exactly 16 gives 2, and anything over 96 gives 7.
    ''' </summary>
    Private Function GetVistaLuxeConnectionBarbQuantity(ByVal sLength As Single) As Integer
        Dim iQty As Integer = 0
        Select Case sLength
            Case Is <= 16
                iQty += 2
            Case Is <= 30
                iQty += 3
            Case Is <= 54
                iQty += 4
            Case Is <= 78
                iQty += 5
            Case Is <= 96
                iQty += 6
            Case Else
                iQty += 7
        End Select

        Return iQty

    End Function

    ''' <summary>
    ''' Uses the same length table as the function above, so 78 gives 5 and 97 gives 7.
    ''' </summary>
    Private Function GetVistaLuxeConnectionBarbQuantity_StopHolder(ByVal sLength As Single) As Integer
        Dim iQty As Integer = 0
        Select Case sLength
            Case Is <= 16
                iQty += 2
            Case Is <= 30
                iQty += 3
            Case Is <= 54
                iQty += 4
            Case Is <= 78
                iQty += 5
            Case Is <= 96
                iQty += 6
            Case Else
                iQty += 7
        End Select

        Return iQty

    End Function

    ''' <summary>
    ''' Each offset is passed ByRef and overwritten, so the values coming in are ignored.
    ''' </summary>
    Private Sub GetVistaLuxeCorePartOffsets_Old(ByVal oWindow As AWindow, ByRef sSillO As Single, ByRef sLeftSideO As Single, ByRef sHeadO As Single, ByRef sRightSideO As Single)

        Dim sLeftSideMittenO As Single
        Dim sSillMittenO As Single
        Dim sRightSideMittenO As Single
        Dim sHeadMittenO As Single

        Dim sExtraO As Single

        Dim iMaxLeft As Integer
        Dim iMaxRight As Integer
        Dim iMaxTop As Integer
        Dim iMaxBottom As Integer

        Dim sSharedMultiO As Single = 0.125

        sSillO = sSharedMultiO
        sLeftSideO = sSharedMultiO
        sHeadO = sSharedMultiO
        sRightSideO = sSharedMultiO

        iMaxLeft = 0
        ' Each count is the depth of the longest chain of overlapping mulled units in that
        ' direction, starting from zero.
        GetMaxNumberOfAttachedUnitsPerSide("Left", oWindow, oWindow, 0, iMaxLeft)

        iMaxRight = 0
        GetMaxNumberOfAttachedUnitsPerSide("Right", oWindow, oWindow, 0, iMaxRight)

        iMaxTop = 0
        GetMaxNumberOfAttachedUnitsPerSide("Top", oWindow, oWindow, 0, iMaxTop)

        iMaxBottom = 0
        GetMaxNumberOfAttachedUnitsPerSide("Bottom", oWindow, oWindow, 0, iMaxBottom)

        sLeftSideMittenO = -0.015625
        sSillMittenO = -0.015625
        sRightSideMittenO = -0.015625
        sHeadMittenO = -0.015625

        ' Left and right neighbours reduce both side offsets together, and top and bottom
        ' neighbours reduce the sill and head. With no neighbours a side ends at 0.125 - 0.015625
        ' = 0.109375, and with two or more it ends at 0.09375.
        If iMaxLeft + iMaxRight >= 2 Then
            sLeftSideO += sLeftSideMittenO
            sRightSideO += sRightSideMittenO
        End If

        If iMaxTop + iMaxBottom >= 2 Then
            sSillO += sSillMittenO
            sHeadO += sHeadMittenO
        End If

        sExtraO = -0.015625

        sLeftSideO += sExtraO
        sRightSideO += sExtraO

        sSillO += sExtraO
        sHeadO += sExtraO

        ' Only the sill of an exterior door gets the extra 3.75.
        If CC_IsExteriorDoor(oWindow) = True Then

            sSillO += 3.75

        End If

    End Sub

    ''' <summary>
    ''' Returns 1.614 × 2 = 3.228. A segment whose orientation name contains "Side" on an exterior
    ''' door gets one length, 1.614.
    ''' </summary>
    Private Function GetVistaLuxeSuperSawFrameAdd(ByVal oWindow As AWindow, ByVal oSeg As CompSegment) As Single

        Dim sLength As Single
        Dim iQty As Integer

        sLength = 1.614

        iQty = 2

        If CC_IsExteriorDoor(oWindow) AndAlso oSeg.Orientation.ToString().Contains("Side") Then

            iQty = 1

        End If

        Return sLength * iQty

    End Function

    ''' <summary>
    ''' iLoopCounter is the current chain depth, and iMaxCounter keeps the deepest depth reached
    ''' across all branches. Callers start both at zero.
    ''' </summary>
    Private Sub GetMaxNumberOfAttachedUnitsPerSide(ByVal strWhichDirection As String, ByVal oOriginalWindow As AWindow, ByVal oWindow As AWindow, ByVal iLoopCounter As Integer, ByRef iMaxCounter As Integer)

        Dim oMullsSide As MullList

        Dim oMull As Mull
        Dim oMulledList As MulledList

        Dim oTestWindow As AWindow

        oMullsSide = New MullList

        ' An unknown direction leaves the list empty, so nothing is counted.
        Select Case strWhichDirection
            Case "Left"

                oMullsSide = oWindow.LeftMulls

            Case "Right"

                oMullsSide = oWindow.RightMulls


            Case "Top"

                oMullsSide = oWindow.TopMulls

            Case "Bottom"

                oMullsSide = oWindow.BottomMulls

        End Select


        iLoopCounter += 1

        For Each oMull In oMullsSide

            ' Mulls with a MullType of 0 are skipped and do not extend the chain.
            If oMull.MullType <> 0 Then

                oMulledList = New MulledList

                Select Case strWhichDirection
                    Case "Left"

                        oMulledList = oMull.LeftWindows

                    Case "Right"

                        oMulledList = oMull.RightWindows

                    Case "Top"

                        oMulledList = oMull.TopWindows

                    Case "Bottom"

                        oMulledList = oMull.BottomWindows

                End Select

                For Each oTestWindow In oMulledList

                    Dim sOverlap As Single = 0.0

                    Select Case strWhichDirection

                        Case "Left", "Right"

                            ' This is the overlap of the two vertical spans. For example, a test
                            ' window at Y 0–40 and an original window at 20–60 give min(40, 60) -
                            ' max(0, 20) = 20.
                            sOverlap = Math.Min(Math.Max(oTestWindow.StartY, oTestWindow.EndY), Math.Max(oOriginalWindow.StartY, oOriginalWindow.EndY)) - Math.Max(Math.Min(oTestWindow.StartY, oTestWindow.EndY), Math.Min(oOriginalWindow.StartY, oOriginalWindow.EndY))

                        Case "Top", "Bottom"

                            sOverlap = Math.Min(Math.Max(oTestWindow.StartX, oTestWindow.EndX), Math.Max(oOriginalWindow.StartX, oOriginalWindow.EndX)) - Math.Max(Math.Min(oTestWindow.StartX, oTestWindow.EndX), Math.Min(oOriginalWindow.StartX, oOriginalWindow.EndX))

                    End Select

                    ' Spans that only touch give zero overlap and are not counted.
                    If Not CommonConstants.SinglesAreEqual(sOverlap, 0.0) AndAlso sOverlap > 0.0 Then
                        If iLoopCounter > iMaxCounter Then
                            iMaxCounter = iLoopCounter
                        End If

                        ' The search recurses from the neighbour but still measures overlap
                        ' against the original window, so only units in line with it extend the
                        ' chain.
                        GetMaxNumberOfAttachedUnitsPerSide(strWhichDirection, oOriginalWindow, oTestWindow, iLoopCounter, iMaxCounter)
                    End If

                Next

            End If

        Next

    End Sub


End Class
