' Adds manufacturing instructions to the bill-of-materials nodes of hung and slider windows. Each
' method reads the window's configuration answers through back-end value lookups, chooses
' instruction values by series, product name and assembly or part name, and appends
' MultilevelBomInstruction entries to the Instructions collection of the assembly or part it was
' given. The methods share no state, so they can be called in any order. The two frame schedule
' methods return early for glass-only units, stand-alone glass parts and assemblies whose name
' lacks "Frame".
#Region "Imports directives"

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports TormeVex
Imports WeltaRia
Imports System.Windows.Forms
Imports System.Drawing

#End Region

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Picks a welder profile code for one sash or unit assembly and records it as "Welder Profile
    ''' Number", unless that instruction is already present. The code comes from nested Select Case
    ''' blocks on series, product name and assembly name. For a combination with no matching case
    ''' the value stays "" and is still passed to AddNewAssemblyInstruction.
    ''' </summary>
    Private Sub AddWelderProfileInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)

        Dim sWelderProfile As String = ""
        ' Set to True for any "Sash Split" answer other than "Even". It stays False when the
        ' window has no Dimensions or no such dimension.
        Dim bSashSplit As Boolean = False
        If oWindow.Dimensions IsNot Nothing Then
            If oWindow.Dimensions("Sash Split") IsNot Nothing Then
                Dim sAns As Object = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                If sAns <> "Even" Then
                    bSashSplit = True
                End If
            End If
        End If

        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' Nite latch answer for the Latitude double hung overrides below; only the exact value
        ' "Yes" is tested.
        Dim sNiteLatch As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", _
                                                                                    "Nite Latch/Fall Protection", True)
        Dim bSplitTop As Boolean = False
        Dim sSashOption As String = ""
        Dim sSubUnit As String = ""
        ' Field service orders keep the sash choice under different Unit questions, so the two
        ' answers are read from "Replacement Item" and "For Which Sub Unit" instead of "Unit Type"
        ' and "Sub Unit Type".
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            sSashOption = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
            sSubUnit = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True)
        Else
            sSashOption = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
            sSubUnit = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)
        End If
        ' bSplitTop is computed here but none of the code below reads it.
        If sSashOption = "Sash Only" And sSubUnit <> "All" Then bSplitTop = True

        If oAssembly.Instructions("Welder Profile Number") Is Nothing Then

            Select Case oWindow.SeriesName

                Case "Latitude Series"
                    Select Case sProductName
                        Case "Double Hung", "Double Hung-Replacement : 3 1/4"" Frame"
                            Select Case oAssembly.Name
                                Case "Sash - Top"
                                    ' The checks run in order and each later match overwrites the
                                    ' earlier one. For example, a split sash with Sub Unit "Top"
                                    ' and nite latch "Yes" goes LDH03, then LDH06, then LDH07, and
                                    ' ends as LDH07.
                                    If Not bSashSplit Then
                                        sWelderProfile = "LDH01"
                                    Else
                                        sWelderProfile = "LDH03"
                                    End If
                                    If sSubUnit = "Top" Then
                                        sWelderProfile = "LDH06"
                                    End If
                                    ' On the top sash the nite latch profile applies only when the
                                    ' sash is split. On the bottom sash below, "Yes" alone selects
                                    ' LDH04.
                                    If sNiteLatch = "Yes" And bSashSplit Then
                                        sWelderProfile = "LDH07"
                                    End If
                                Case "Sash - Bottom"
                                    If Not bSashSplit Then
                                        sWelderProfile = "LDH01"
                                    Else
                                        sWelderProfile = "LDH02"
                                    End If
                                    If sSubUnit = "Bottom" Then
                                        sWelderProfile = "LDH05"
                                    End If
                                    If sNiteLatch = "Yes" Then
                                        sWelderProfile = "LDH04"
                                    End If
                            End Select
                        ' The left and right sashes share one profile and the center sash has its
                        ' own. Other assembly names leave the profile empty.
                        Case "Triple Sliders", "Triple Sliders-Replacement : 3 1/4"" Frame"
                            Select Case oAssembly.Name
                                Case "Sash - Left", "Sash - Right"
                                    sWelderProfile = "LTS01"
                                Case "Sash - Center"
                                    sWelderProfile = "LTS02"
                            End Select
                        Case "Single Hung"
                            sWelderProfile = "LSH02"
                        Case "Double Slider", "Double Slider-Replacement : 3 1/4"" Frame"
                            sWelderProfile = "LDS01"
                        Case "Single Slider", "Picture Sliders"
                            sWelderProfile = "LSS02"
                        Case "Basement"
                            sWelderProfile = "LHP02"
                    End Select

                Case "Windquest Series"

                    Select Case sProductName
                        Case "Double Hung"
                            Select Case oAssembly.Name
                                Case "Sash - Top"
                                    sWelderProfile = "WDH03"
                                Case "Sash - Bottom"
                                    sWelderProfile = "WDH04"
                            End Select
                        Case "Single Hung"
                            sWelderProfile = "WSH02"
                        Case "Single Slider"
                            sWelderProfile = "WSS02"
                    End Select
            End Select

            AddNewAssemblyInstruction(oAssembly, "Welder Profile Number", sWelderProfile)
        End If


    End Sub

    ''' <summary>
    ''' Copies the part's "Part Type" value into a "1029M - Hung Frame Saw Parts List" instruction
    ''' and adds a "Saw Loading Order" rank. The saw list instruction is added only when the part
    ''' type is non-empty, but the loading order is always added.
    ''' </summary>
    Private Sub Add_1029M_HungFrameSawPartsListInstruction(ByVal oWindow As WeltaRia.AWindow, _
                                                           ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As MultilevelBomPart)

        Dim oInstruction As New MultilevelBomInstruction("1029M - Hung Frame Saw Parts List", "")
        If oPart.Instructions("Part Type") IsNot Nothing Then
            oInstruction.Value = oPart.Instructions("Part Type").Value
        End If
        If oInstruction.Value <> "" Then
            oPart.Instructions.Add(oInstruction)
        End If

        Dim oLoadOrder As New MultilevelBomInstruction("Saw Loading Order", "1")
        ' Ranks are Jamb 1, Head 2, Sill and Head/Sill both 3, and anything else, including an
        ' empty part type, 4.
        Select Case oInstruction.Value
            Case "Jamb"
                oLoadOrder.Value = "1"
            Case "Head"
                oLoadOrder.Value = "2"
            Case "Sill"
                oLoadOrder.Value = "3"
            Case "Head/Sill"
                oLoadOrder.Value = "3"
            Case Else
                oLoadOrder.Value = "4"
        End Select
        oPart.Instructions.Add(oLoadOrder)

    End Sub

    ''' <summary>
    ''' Tags a frame assembly for the hung line sub-assembly schedule and adds the instructions that
    ''' depend on that schedule: replacement screen, applied exterior accessories, PDL-before-mull,
    ''' keeper sash location, nite latch, sash limiter and tilt latch location.
    ''' </summary>
    Private Sub Add_1038M_HungFrameSubAssemblyScheduleInstruction(ByVal oWindow As WeltaRia.AWindow, _
                                                           ByVal oAssembly As CommonLibrary.MultilevelBom)
        If oAssembly.Name.Contains("Frame") = False Then Exit Sub
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit",  _
                                        "Unit Type", True) = "Glass Only" Then Exit Sub
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub

        Dim oInstruction As New MultilevelBomInstruction("1038M - Hung Frame Sub Assembly Schedule", _
                                                         "Hung Line")
        oAssembly.Instructions.Add(oInstruction)

        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sSashIDType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", _
                                                                                     "Model", True)
        Dim sScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                            "Hardware-Accessories", "Screen(s) Applied", True)
        Dim oScreen As New MultilevelBomInstruction("Replacement Screen Applied", sScreen)
        ' A screen instruction is added only when screens are applied and the model is the 3 1/4"
        ' replacement frame. The instruction object is built either way.
        If sScreen = "Yes" And sSashIDType = "Replacement : 3 1/4"" Frame" Then
            oAssembly.Instructions.Add(oScreen)
        End If

        ' The casing and jamb answers are read from the parent wrapping, not from the window
        ' itself. sJambApplied is read but not used below.
        Dim sAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                                     oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim sExtApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                                     oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
        Dim sJambApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                                     oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
        ' "J" Channel is excluded even when the accessories are applied. The same instruction
        ' object goes on this assembly and on every top-level BOM node named "Unit".
        If sExtApplied = "Yes" And sAccessories <> """J"" Channel" Then
            Dim oAccessories As New MultilevelBomInstruction("Applied Accessories", sAccessories)
            oAssembly.Instructions.Add(oAccessories)
            For Each oHung As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                If oHung.Name = "Unit" Then
                    oHung.Instructions.Add(oAccessories)
                End If
            Next
        End If

        If oWindow.ParentCommon IsNot Nothing Then
            If oWindow.ParentCommon.Mulls.Count > 0 Then

                Dim bDividerMull As Boolean = False
                Dim bPDL As Boolean = False
                Dim bTransomsStudios As Boolean = False

                ' The scan stops at the first window whose first BOM node has a Transom or Studio
                ' product type. bPDL therefore reflects only that window's grille style.
                For Each hWindow As WeltaRia.AWindow In oWindow.ParentCommon.Windows
                    If hWindow.MultiLevelBOM IsNot Nothing Then
                        If hWindow.MultiLevelBOM.Count > 0 Then
                            If hWindow.MultiLevelBOM(0).Instructions("Product Type") IsNot Nothing Then
                                If hWindow.MultiLevelBOM(0).Instructions("Product Type").Value.Contains("Transom") _
                                    Or hWindow.MultiLevelBOM(0).Instructions("Product Type").Value.Contains("Studio") Then
                                    bTransomsStudios = True
                                    Dim sGrilleStyle As String = CSSharedFunctions.GetGrilleAppBackEndValue(hWindow.Grilleapp)
                                    If sGrilleStyle = "Performance Divided Lites" Then
                                        bPDL = True
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                For Each oMull As WeltaRia.Mull In oWindow.ParentCommon.Mulls
                    If oMull.MullType = MullTypes.Divider Then
                        bDividerMull = True
                        Exit For
                    End If
                Next

                ' All three conditions must hold: a divider mull exists, a transom or studio
                ' window is present, and that window uses Performance Divided Lites.
                If bDividerMull = True And bTransomsStudios = True And bPDL = True Then
                    Dim oPDLMullBefore As New MultilevelBomInstruction("PDL Applied Before Mull", "PDL Applied Before Mull")
                    oAssembly.Instructions.Add(oPDLMullBefore)
                End If

            End If
        End If

        Dim sNiteLatch As String

        If sProductName = "Triple Sliders" Or sProductName = "Triple Sliders-Replacement : 3 1/4"" Frame" Then
            ' determine glass location measurement (Left Glass End X)
            Dim sKSLoc As Single = 0
            ' For plain Triple Sliders the loop keeps going, so the last "Left Glass" sub-unit
            ' sets the location. For the replacement frame the first one does. The offset from the
            ' glass end is 1.609375 for plain frames and 2.6875 for replacement frames.
            For Each subWindow As WeltaRia.AWindow In oWindow.SubUnits
                If subWindow.SubUnitName = "Left Glass" Then
                    If sProductName = "Triple Sliders" Then
                        sKSLoc = subWindow.EndX - 1.609375
                    ElseIf sProductName = "Triple Sliders-Replacement : 3 1/4"" Frame" Then
                        sKSLoc = subWindow.EndX - 2.6875
                        Exit For
                    End If
                End If
            Next
            ' A location of zero or less, including when no "Left Glass" sub-unit exists, adds
            ' nothing. Example: EndX 30 on plain Triple Sliders gives 28.390625, which is already
            ' a multiple of 1/64. It is stored in decimal form and also as a fraction with an inch
            ' mark.
            If sKSLoc > 0 Then
                sKSLoc = GeneralMath.Round(sKSLoc, 0.015625)
                Dim oGLL As New MultilevelBomInstruction("Keeper Sash Location", CStr(sKSLoc))
                oAssembly.Instructions.Add(oGLL)
                Dim sFractionLoc As String = GeneralMath.ConvertDecimalToFraction(sKSLoc, 0.015625, _
                    GeneralMath.RoundDirection.Nearest) & """"
                Dim oGLLFrac As New MultilevelBomInstruction("Keeper Sash Location (Fractional Inches)", sFractionLoc)
                oAssembly.Instructions.Add(oGLLFrac)
            End If
        End If

        ' The nite latch instruction needs an existing "Glass Location" of "Keeper Sash" on this
        ' assembly. Windquest windows never get it.
        If oWindow.SeriesName <> "Windquest Series" Then
            If oAssembly.Instructions("Glass Location") IsNot Nothing Then
                If oAssembly.Instructions("Glass Location").Value = "Keeper Sash" Then
                    sNiteLatch = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", _
                                                                                  "Nite Latch/Fall Protection", True)
                    If sNiteLatch <> "" Then
                        Dim oNL As New MultilevelBomInstruction("Nite Latch/Fall Protection", sNiteLatch)
                        oAssembly.Instructions.Add(oNL)
                    End If
                End If
            End If
        End If

        Dim sGL As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Sash Limiter", True)

        ' Contains is used, so any answer that includes "Yes" qualifies. Latitude windows are
        ' excluded.
        If sGL.Contains("Yes") And oWindow.SeriesName.ToString() <> "Latitude Series" Then
            Dim oSashLimiter As New MultilevelBomInstruction("Sash Limiter", sGL)
            oAssembly.Instructions.Add(oSashLimiter)
        End If


        If oWindow.SeriesName = "Windquest Series" And sProductName = "Single Slider" Then
            ' The tilt latch sits 0.5625 past half the window width. For example, a width of 36
            ' gives 18 + 0.5625 = 18.5625.
            Dim dTiltLatchLoc As Single = CSng(oWindow.Width / 2 + 0.5625)
            AddNewAssemblyInstruction(oAssembly, "Tilt Latch Location", CStr(dTiltLatchLoc))
        End If
    End Sub

    ''' <summary>
    ''' Adds the "1037M - Hung Frame Welding Schedule" instruction with value "Hung Line" to frame
    ''' assemblies. Glass-only units and stand-alone glass parts get nothing.
    ''' </summary>
    Private Sub Add_1037M_HungFrameWeldingScheduleInstruction(ByVal oWindow As WeltaRia.AWindow, _
                                                           ByVal oAssembly As CommonLibrary.MultilevelBom)
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", _
                                        "Unit Type", True) = "Glass Only" Then Exit Sub
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub

        'Exclude sub assembly if= Hung, Single Hung and Unit does not equal "Single Hung"
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' This exclusion matches only an assembly named exactly "Frame". Other assemblies whose
        ' names contain "Frame" still pass the Contains check below and get the instruction.
        If oWindow.SeriesName = "Windquest Series" And sProductName = "Single Hung" And oWindow.Shape <> WindowTypes.SingleHung And _
            oAssembly.Name = "Frame" Then
            Exit Sub
        End If

        If oAssembly.Name.Contains("Frame") = False Then Exit Sub

        Dim oInstruction As New MultilevelBomInstruction("1037M - Hung Frame Welding Schedule", _
            "Hung Line")
        oAssembly.Instructions.Add(oInstruction)

    End Sub

End Class
