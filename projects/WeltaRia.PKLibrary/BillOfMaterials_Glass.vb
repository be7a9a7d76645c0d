' Supplies glass bill-of-materials hooks: a custom BOM value function that prices every request at
' "0", and a routine run after the common BOM calculation that walks each window's multilevel BOM.
' That routine hands every row whose name contains "Glass" to GlassInstructionsCosting together
' with the window it belongs to. The walk goes only three levels deep, so rows below that depth
' are never costed here.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Glass
    Inherits VSAPKLibrary

    ''********************************************************************************
    '' Billing Functions--------------------------
    ''******************************************************************************** 

    ''These functions must return a string with the numerical value of the price.
    Public Function CustomBOMValue_Glass(ByVal oWindow As WeltaRia.Window, ByVal FunctionName As String, ByVal PartID As Integer, ByVal AssemblyID As Integer) As String
        ' The price comes back as a string, and every function name, part and assembly gets "0".
        CustomBOMValue_Glass = "0"
    End Function

    '############################################################################################################
    'CS Logic Out After Common Calculations
    '############################################################################################################

    Public Sub CSAfterCommonBOMCalculated_Glass(ByVal common As AVSACommon)
        Dim iWin As Integer
        Dim bUserOnDevServer As Boolean
        Dim bUserOnTestServer As Boolean
        Dim bCC_RunBOM As Boolean

        Dim I As Integer
        Dim oRowBOM As TormeVex.MultilevelBom
        Dim oRowSubBOM As TormeVex.MultilevelBom
        Dim oRowSubSubBOM As TormeVex.MultilevelBom

        ' Windows are indexed from zero, so an empty Windows collection does no work.
        For iWin = 0 To ((common.Windows.Count) - 1)
            bCC_RunBOM = CSSharedFunctions.CC_RunBOM(common.Windows(iWin))
            bUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(common.Windows(iWin))
            bUserOnTestServer = CSSharedFunctions.CC_IsUserOnTestServer(common.Windows(iWin))
            bCC_RunBOM = True
            If bCC_RunBOM = True Then
                For I = 0 To ((common.Windows(iWin).MultiLevelBOM.Count) - 1)
                    For Each oRowBOM In common.Windows(iWin).MultiLevelBOM(I)
                        ' Contains is case-sensitive, so a name with lower-case "glass" is
                        ' skipped. Each level is checked on its own, so a matching parent and a
                        ' matching child are both passed on.
                        If oRowBOM.Name.Contains("Glass") Then GlassInstructionsCosting(common.Windows(iWin), oRowBOM)
                        For Each oRowSubBOM In oRowBOM
                            If oRowSubBOM.Name.Contains("Glass") Then GlassInstructionsCosting(common.Windows(iWin), oRowSubBOM)
                            ' This is the deepest level visited, and its children are not
                            ' enumerated.
                            For Each oRowSubSubBOM In oRowSubBOM
                                If oRowSubSubBOM.Name.Contains("Glass") Then GlassInstructionsCosting(common.Windows(iWin), oRowSubSubBOM)
                            Next
                        Next
                    Next
                Next
            End If
        Next
    End Sub

    '############################################################################################################
    'END of CSAfterCommonBOMCalculated
    '############################################################################################################
End Class
