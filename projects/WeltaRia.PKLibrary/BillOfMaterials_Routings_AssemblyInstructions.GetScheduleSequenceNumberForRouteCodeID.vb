' Works out production-line labels for vinyl units, and finds the first numeric workstation
' sequence number for a route code. GetProductionLine_Wrapping_Vinyl reads every unit in
' Common.Windows and counts each one into a bucket based on its series and product name.
' Radius-head and geometric units go into a separate specials count. It then picks one label by a
' fixed priority and may add a specials prefix. Glass-only, screen-only and bay/bow checks, all
' read from the first unit, can replace that label. GetProductionLine_Units_Vinyl labels one
' window directly, and the three methods share no state.
Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.LanguageLibrary
Imports ZALDETIA.DataPackageLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Walks the rows returned by BOM_GetWorkstationDepartmentLocations in table order and stops at
    ''' the first row whose SequenceNumber is numeric, ignoring every later row. For example, rows
    ''' holding "", "12" and "5" give 12. A table that is Nothing, is empty or has no numeric value
    ''' falls through to 0.
    ''' </summary>
    Private Function GetScheduleSequenceNumberForRouteCodeID(ByVal iRouteCodeID As Integer) As Integer

        Dim iSeqNo As Integer = 0

        Dim dtStations As DataTable = CSSharedFunctions.BOM_GetWorkstationDepartmentLocations(LibraryObject, iRouteCodeID, False)

        If Not dtStations Is Nothing Then
            For Each drStations As DataRow In dtStations.Rows
                If (Not drStations Is Nothing) Then
                    If ((Not drStations.Item("SequenceNumber") Is Nothing) AndAlso (IsNumeric(drStations.Item("SequenceNumber")))) Then
                        ' CInt rounds a fractional value to the nearest even integer, so "12.5"
                        ' returns 12.
                        Return CInt(drStations.Item("SequenceNumber"))
                    End If
                End If
            Next
        End If

        Return iSeqNo
    End Function

    Public Function GetProductionLine_Wrapping_Vinyl(ByVal Common As VSACommon) As String
        Dim FinalGProdLine As String = ""
        ' These Single counters are used as whole-unit counts. llneSW counts casement-line units,
        ' lGlidSW hung-line units, ldoorSW patio units, lSpecialSW swinging doors, lcasSW Teutonic
        ' units and loversizedSW radius-head or geometric units.
        Dim llneSW As Single = 0, lcasSW As Single = 0, lGlidSW As Single = 0, lSpecialSW As Single = 0, ldoorSW As Single = 0
        Dim loversizedSW As Single = 0
        Dim tlIsRadiusHead As Boolean, tlIsGeometric As Boolean, tlIsOversized As Boolean
        Dim tsProduct As String, tsProductionLine As String = ""
        Dim tsTreeName As String
        DebugLog("....Calling GetProductionLine_Wrapping...")
        ' The tree name comes only from the first unit, yet it can replace the label worked out
        ' from all units at the end.
        tsTreeName = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, Common.Windows(0))
        For tcwin = 0 To Common.Windows.Count - 1

            tlIsOversized = CSSharedFunctions.CC_IsOversized(Common.Windows(tcwin))
            tlIsGeometric = CSSharedFunctions.CC_IsGeometric(Common.Windows(tcwin))
            tlIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(Common.Windows(tcwin))
            tsProduct = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, Common.Windows(tcwin))
            Dim tsUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(tcwin), "Unit", "Model", True, "")
            If tsUnitModel.Contains("Replacement") Then
                If tlIsOversized = True Then
                    tlIsOversized = False
                End If
            End If

            ' The series is read from each unit, so every unit is classed under its own
            ' series.
            Select Case Common.Windows(tcwin).SeriesName.ToString

                ' In this series, radius-head or geometric units move to the specials count,
                ' except sliding doors, which always count as Patio. A product name missing from
                ' every list adds to no counter.
                Case "Latitude Series"

                    Select Case tsProduct

                        Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "Casement Bay", "Casement Bow", "Double Hung Studio-Replacement : 3 1/4"" Frame", "Double Hung Transom-Replacement : 3 1/4"" Frame"          'Production line = Case
                            If tlIsRadiusHead = True Or tlIsGeometric = True Then
                                loversizedSW = loversizedSW + 1
                            Else
                                llneSW = llneSW + 1
                            End If

                        Case "Double Hung", "Double Slider", "Single Hung", "Single Slider", "Triple Sliders", "Picture Sliders", "Basement", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Double Hung Bay", "Double Hung-Replacement : 3 1/4"" Frame", "Double Slider-Replacement : 3 1/4"" Frame", "Triple Sliders-Replacement : 3 1/4"" Frame", "Double Hung Studio-Replacement : 1 7/16"" Sash"          'Production line = Hung
                            If tlIsRadiusHead = True Or tlIsGeometric = True Then
                                loversizedSW = loversizedSW + 1

                            Else
                                lGlidSW = lGlidSW + 1
                            End If

                        Case "Sliding Door", "Sliding Door Transom", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                            ldoorSW = ldoorSW + 1           'Production line = Patio
                        Case "Exterior Swinging Door", "Swinging Door Transom"             'Production line = Purchase Fentech
                            If tlIsRadiusHead = True Or tlIsGeometric = True Then
                                loversizedSW = loversizedSW + 1
                            Else
                                lSpecialSW = lSpecialSW + 1
                            End If
                    End Select
                ' In this series, hung products count as Hung even when radius-head or geometric,
                ' and there is no swinging-door case.
                Case "Windquest Series"
                    Select Case tsProduct
                        Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Sliding Door Transom"          'Production line = Case
                            If tlIsRadiusHead = True Or tlIsGeometric = True Then
                                loversizedSW = loversizedSW + 1
                            Else
                                llneSW = llneSW + 1
                            End If
                        Case "Double Hung", "Double Slider", "Single Hung", "Single Slider"          'Production line = Hung
                            lGlidSW = lGlidSW + 1
                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                            ldoorSW = ldoorSW + 1           'Production line = Patio
                    End Select
                ' Teutonic units are counted by shape alone; their product name is never checked.
                Case "Teutonic Series"
                    If tlIsRadiusHead = True Or tlIsGeometric = True Then
                        loversizedSW = loversizedSW + 1
                    Else
                        lcasSW = lcasSW + 1
                    End If
            End Select
        Next tcwin

        ' Priority is swinging door, then Hung, then Patio, then Teutonic, with Casement as the
        ' fallback. For example, two casements and one double hung give "Hung Line". If no unit
        ' was counted at all, the result is still "Casement Line".
        If lSpecialSW > 0 Then
            FinalGProdLine = "Purchased Fentech Door Unit"
        Else
            If lGlidSW > 0 Then
                FinalGProdLine = "Hung Line"
            Else
                If ldoorSW > 0 Then
                    FinalGProdLine = "Patio Line"
                Else
                    If lcasSW > 0 Then
                        FinalGProdLine = "Teutonic Series"
                    Else
                        FinalGProdLine = "Casement Line"
                    End If
                End If
            End If
        End If

        ' Specials only ever adds to or replaces the label chosen above. One geometric casement
        ' plus one double hung gives "Specials Line/Hung Line". Units that are all radius-head or
        ' geometric give "Specials Line".
        If loversizedSW > 0 Then
            If lGlidSW = 0 And llneSW = 0 And ldoorSW = 0 And lSpecialSW = 0 And lcasSW = 0 Then
                FinalGProdLine = "Specials Line"
            ElseIf lGlidSW > 0 Or llneSW > 0 Or ldoorSW > 0 Or lSpecialSW > 0 Or lcasSW > 0 Then
                FinalGProdLine = "Specials Line/" & FinalGProdLine
            End If
        End If

        ' Unit Type is read from the first unit only and is taken to describe the whole order.
        tsProductionLine = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")

        ' A glass-only or stand-alone glass order replaces every series-based label, including any
        ' Specials prefix.
        If tsProductionLine = "Glass Only" Or CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.Windows(0)) Then
            FinalGProdLine = "Loose Glass Only"
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Glass", "Glazing Bead", True, "") = "Included" Then
                FinalGProdLine = FinalGProdLine & " w/Glazing Bead"
            End If
        ElseIf tsProductionLine = "Screen Only" Then
            FinalGProdLine = "Loose Screen Only"
        End If

        ' This check runs last, so a tree name containing "Bay" or "Bow" wins even over the loose
        ' glass and screen labels, giving the tree name followed by " Unit".
        If (tsTreeName.Contains("Bay") Or tsTreeName.Contains("Bow")) Then
            FinalGProdLine = tsTreeName & " Unit"
        End If

        Return FinalGProdLine
    End Function

    ''' <summary>
    ''' Classifies one window with the same series and product lists as the order-level method but
    ''' returns the line name at once. It returns an empty string when the series or product matches
    ''' no case.
    ''' </summary>
    Public Function GetProductionLine_Units_Vinyl(ByVal oWindow As AWindow) As String
        Dim tsProdLine As String = "", tsProduct As String
        Dim tlIsRadiusHead As Boolean, tlIsGeometric As Boolean, tlIsOversized As Boolean

        tsProduct = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        tlIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        tlIsGeometric = CSSharedFunctions.CC_IsGeometric(oWindow)
        tlIsOversized = CSSharedFunctions.CC_IsOversized(oWindow)
        ' Replacement models never keep the oversized flag.
        Dim tsUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        If tsUnitModel.Contains("Replacement") Then
            If tlIsOversized = True Then
                tlIsOversized = False
            End If
        End If

        Select Case oWindow.SeriesName.ToString

            Case "Latitude Series"

                Select Case tsProduct
                    Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "Casement Bay", "Casement Bow", "Double Hung Studio-Replacement : 3 1/4"" Frame", "Double Hung Transom-Replacement : 3 1/4"" Frame"          'Production line = Case
                        tsProdLine = "Casement Line"
                    Case "Double Hung", "Double Slider", "Single Hung", "Single Slider", "Triple Sliders", "Picture Sliders", "Basement", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Double Hung Bay", "Double Hung-Replacement : 3 1/4"" Frame", "Double Slider-Replacement : 3 1/4"" Frame", "Triple Sliders-Replacement : 3 1/4"" Frame", "Double Hung Studio-Replacement : 1 7/16"" Sash"          'Production line = Hung
                        tsProdLine = "Hung Line"
                    ' Unlike the order-level method, "Exterior Swinging Door" here yields
                    ' "Purchased Fentech Unit", without the word "Door".
                    Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor", "Sliding Door Transom"
                        tsProdLine = "Patio Line"
                    Case "Exterior Swinging Door"             'Production line = Purchase Fentech
                        tsProdLine = "Purchased Fentech Unit"
                End Select

            Case "Windquest Series"

                Select Case tsProduct
                    Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Sliding Door Transom"          'Production line = Case
                        tsProdLine = "Casement Line"
                    Case "Double Hung", "Double Slider", "Single Hung", "Single Slider"          'Production line = Hung
                        tsProdLine = "Hung Line"
                    ' "Sliding Door Transom" is already matched by the casement case above, and
                    ' the first matching case wins, so Windquest transoms get "Casement Line".
                    Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor", "Sliding Door Transom"
                        tsProdLine = "Patio Line"
                End Select

            ' Teutonic and Forgent units take the series name as their line, whatever the product.
            Case "Teutonic Series"

                tsProdLine = "Teutonic Series"

            Case "Forgent Series"

                tsProdLine = "Forgent Series"

        End Select

        ' Any radius-head or geometric window becomes "Specials", not "Specials Line", in every
        ' series including sliding doors. Plant-on product types keep their series-based line.
        If (tlIsRadiusHead Or tlIsGeometric) And Not (oWindow.ProductType = PT_PLANT_ON) Then
            tsProdLine = "Specials"
        End If
        Return tsProdLine
    End Function
End Class
