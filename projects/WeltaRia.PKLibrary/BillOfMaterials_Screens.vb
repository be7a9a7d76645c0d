' Post-BOM hooks walk every window of a common configuration and pass matching multi-level BOM
' assemblies to screen or storm-window-combination builders. Each hook skips windows flagged as
' other shapes and reads the window's Unit/Unit Type answer. It stops the whole pass at the first
' window whose unit type it does not accept. The screen hook sends "Screen" assemblies to
' instruction builders, and the combination hook sends "Combination" assemblies to a part builder.
Imports System.Reflection
Imports ADPTables
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports WeltaRia.CommonFunctions
Imports WeltaRia.Interface
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.FileSystem
Imports Microsoft.VisualBasic.Strings
Imports System.Data.SqlClient

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

#Region "Rounding - Adding Code on 5/18/12 to deal with X.005"

#End Region

#Region "BOM and Costing Functions"
    ''' <summary>
    ''' Calls CC_RunBOM on the window and then returns the string "0" whatever the function name,
    ''' part or assembly passed in.
    ''' </summary>
    Public Function CustomBOMValue_Screens(ByVal oWindow As Window, ByVal FunctionName As String, ByVal PartID As Integer, ByVal AssemblyID As Integer) As String
        Dim bNoBOM As Boolean = CSSharedFunctions.CC_RunBOM(oWindow)
        Return "0"
    End Function

#Region "Screen Parts"
    Public Sub CSAfterCommonBOMCalculated_Screens(ByVal common As AVSACommon)
        Dim oWindow As AWindow
        Dim nDrawingMode As String
        Dim bStandAlone As Boolean
        Dim bNoBOM As Boolean = CSSharedFunctions.CC_RunBOM(common.Windows(0))
        ' The flag is set to True here, so the window loop below runs whatever CC_RunBOM returned.
        bNoBOM = True
        If bNoBOM Then
            'Intermediate fix to resolve # 27 from the Training 2 list (only) until implementatio of BOM Sharing sub-tree
            Dim nWindowIndex As Integer
            For nWindowIndex = 0 To common.Windows.Count - 1
                oWindow = common.Windows(nWindowIndex)
                'Check if other shape---------------------------------------
                If CSSharedFunctions.CC_IsOtherShape(oWindow) Then GoTo SkipWindow
                nDrawingMode = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                bStandAlone = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow)
                ' A stand-alone component-parts screen counts as "Screen Only" whatever its Unit
                ' Type answer is.
                If bStandAlone = True Then nDrawingMode = "Screen Only"
                Select Case nDrawingMode
                    Case "Complete Unit", "Screen Only", "", "Frame Only", "Component Part Kit"
                    ' Exit Sub ends the whole method, not just this window. For windows typed
                    ' "Complete Unit", "Door Only" and "Screen Only", only the first is processed
                    ' and the third is never reached.
                    Case Else : Exit Sub
                End Select
                Dim nAssemblyIndex As Integer
                Dim oMultiLevelBOM As MultilevelBom
                For nAssemblyIndex = 0 To common.Windows(nWindowIndex).MultiLevelBOM.Count - 1
                    For Each oMultiLevelBOM In common.Windows(nWindowIndex).MultiLevelBOM(nAssemblyIndex)
                        ' Contains is an ordinal, case-sensitive substring test, so any assembly
                        ' whose name includes "Screen" matches, while "screen" does not.
                        If oMultiLevelBOM.Name.Contains("Screen") Then
                            AssignScreenAssemblyInstructions(oWindow, oMultiLevelBOM)
                            ' Special-order instructions are applied after the standard assembly
                            ' instructions for the same assembly.
                            SpecialOrderScreenInstructions(oWindow, oMultiLevelBOM)
                        End If
                    Next
                Next
            SkipWindow:
            Next
        End If
    End Sub

#Region "Screen"
#Region "Standard Assembly"
#End Region

#End Region

    Public Sub CSAfterCommonBOMCalculated_StormWindowCombination(ByVal common As AVSACommon)
        Dim arrCompSegs() As CompSegment
        arrCompSegs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(common.Windows), False, False, True)
        Dim oWindow As AWindow
        Dim nDrawingMode As String
        Dim bNoBOM As Boolean = CSSharedFunctions.CC_RunBOM(common.Windows(0))

        ' Windows are processed only when CC_RunBOM on the first window returns True; otherwise
        ' the hook does nothing.
        If bNoBOM Then
            'Intermediate fix to resolve # 27 from the Training 2 list (only) until implementatio of BOM Sharing sub-tree
            Dim nWindowIndex As Integer
            For nWindowIndex = 0 To common.Windows.Count - 1
                oWindow = common.Windows(nWindowIndex)
                'Check if other shape---------------------------------------
                If CSSharedFunctions.CC_IsOtherShape(oWindow) Then GoTo SkipWindow
                nDrawingMode = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                Select Case nDrawingMode
                    ' Accepted types are "Complete Unit", "Combination Only" and an empty answer.
                    ' Any other type ends the method at this window.
                    Case "Complete Unit", "Combination Only", ""
                    Case Else : Exit Sub
                End Select
                Dim nAssemblyIndex As Integer
                Dim oMultiLevelBOM As MultilevelBom
                For nAssemblyIndex = 0 To common.Windows(nWindowIndex).MultiLevelBOM.Count - 1
                    For Each oMultiLevelBOM In common.Windows(nWindowIndex).MultiLevelBOM(nAssemblyIndex)
                        ' Only assemblies whose names contain "Combination" get storm-window
                        ' combination parts built.
                        If oMultiLevelBOM.Name.Contains("Combination") Then
                            CreateBOMParts_StormWindowCombination(oWindow, oMultiLevelBOM)
                        End If

                    Next
                Next
' This label is reached through the GoTo for other-shape windows, so they fall straight through to
' the next window.
SkipWindow:
            Next
        End If
    End Sub

#Region "Storm Door around Entry Door Combination"
#End Region

#End Region

#End Region
End Class
