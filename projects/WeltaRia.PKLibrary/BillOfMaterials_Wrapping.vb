Imports System.Collections.Generic
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    Private tm_oCurrentHistoryContext As IPkScriptHistory
    Private tm_oContextStack As New Stack(Of IPkScriptHistory)
    Private tm_iHistoryIndex As Integer = -1
    Private tm_bHistoryEnabled As Boolean = True


#Region " Custom BOM Values Default Implementation"
    '***************************************************************************
    ' This function is intended to calculate a Custom BOM Calculated Value for 
    ' those values that cannot be directly mapped to question metapage values 
    ' based on simple mapping as handled by the default Common BOM calculation.
    ' You may use this function to calculate the custom BOM value to your liking.
    ' This function is called indirectly from the common BOM.  Be sure the value
    ' returned is the correct data type as required by the value to be mapped!
    '***************************************************************************
    Public Function CustomBOMValue_Wrapping(ByVal oWindow As Window, _
            ByVal FunctionName As String, ByVal PartID As Integer, _
            ByVal AssemblyID As Integer) As String

        ' Return default value of 0
        Return "0"

    End Function
#End Region

    ' This function is the implementation for the CS_AfterCommonBomCalculated for the wrapping catalog
    Public Sub CSAfterCommonBOMCalculated_Wrapping(ByVal common As AVSACommon)

        ' This function is called after the common BOM for a given catalog or set of 
        ' catalogs has been calculated.  It is the last function called by the common BOM
        ' function and is therefore the last chance you have to modify the common BOM prior
        ' to it being used by the downsteam legacy BOM calculation, pricing and orders.
        ' 
        ' THIS FUNCTION IS NOT CALLED FROM THE LEGACY BOM CALCULATION DIRECTLY 
        ' AS WITH THE OTHER PKLIBRARY BOM FUNCTIONS (i.e. AfterComponentLoop, etc.)


        ' You should not add options to the common BOM from this function.  You should
        ' use SQL in metadata.mdb against the commonbom table to add options to the
        ' common bom if at all possible...!!! Only attempt to add options in this function
        ' when it is abolutely impossible possible to accomplish the desired result 
        ' using the metapage and metadata.mdb.

#Region "Handling Pre-Configuration"

        ' Window Project Configuration
        ' Place your code to modify the common BOM here in this code block
        Dim bWindowProject As Boolean = True
        If bWindowProject = True Then

            WrappingGeoBom(common)

        End If
#End Region

    End Sub

    'This function handles adding the geo set.
    Private Sub WrappingGeoBom(ByVal common As AVSACommon)
        Dim bIsVinyl As Boolean
        ' Only the first window decides vinyl or wood for the whole order. Windows must not be
        ' empty, or indexing it throws.
        bIsVinyl = CC_IsVinyl(common.Windows(0))

        If bIsVinyl = True Then
            VinylWrappingGeoBom(common)
            VinylMullComponentGeoBom(common)
            VinylMullComponentGeoBom_TeutonicSeries(common)
            VinylMullComponentGeoBom_ForgentSeries(common)
        Else
            WoodWrappingGeoBom(common)
        End If

        ' This loop runs after every vinyl or wood routine has added its entries. That way each
        ' multilevel BOM, including the ones just added, gets the sub-unit instruction. Keep it
        ' after those calls.
        For Each mlb As MultilevelBom In common.MultiLevelBOM
            LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "AddIsSubUnitIncludedAssemblyInstruction", New Object() {common.Windows(0), mlb})
        Next

    End Sub

    Private Sub VinylWrappingGeoBom(ByVal common As AVSACommon)
        Dim strQuestionCategory As String = "Casing-Jambs-Trim"
        Dim strQuestiongGroupName As String = "Exterior Casing/Accessories"


        Dim strExteriorCasingInclude As String = GetQuestionCurrentBackEndValue( _
        CType(common.Windows(0).ParentWrapping, VSAWrapping), _
        strQuestionCategory, strQuestiongGroupName)

        Dim sQuestionCategory As String = "Casing-Jambs-Trim"
        Dim sQuestionGroupName As String = "Interior Casing/Accessories"
        Dim sInteriorCasingInclude As String = GetQuestionCurrentBackEndValue( _
                CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                sQuestionCategory, sQuestionGroupName)

        Dim myQuestionCategory As String = "Casing-Jambs-Trim"
        Dim myQuestionGroupName As String

        myQuestionGroupName = "Jamb Depth"
        Dim strjambdepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                myQuestionCategory, myQuestionGroupName)

        myQuestionGroupName = "Jamb Base"
        Dim myAns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                myQuestionCategory, myQuestionGroupName, False)

        myQuestionGroupName = "Jambs Applied"
        Dim myAns2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                myQuestionCategory, myQuestionGroupName, False)

        Dim StopType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                 CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                 "Casing-Jambs-Trim", "Casing Stops")

        Dim myJambDepth As Single = CommonConstants.Frac2Num(strjambdepth)

        Dim clip As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                 CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                 "Casing-Jambs-Trim", "Installation Clips")

        Dim myPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
               CType(common.Windows(0).ParentWrapping, VSAWrapping), _
               "Casing-Jambs-Trim", "Replacement Prep")

        Dim myInstallMethod As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Installation Method", True)

        Dim myGrooveFiller As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
                     CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Frame Groove Filler")

        Dim mydrip As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Drip Cap")

        Dim SeriesName As String = common.Windows(0).SeriesName.ToString

        Dim isBow As Boolean = CSSharedFunctions.CC_IsCasementBow(common.Windows(0))
        Dim isBay As Boolean = CSSharedFunctions.CC_IsCasementBay(common.Windows(0))
        Dim isBayDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(common.Windows(0))
        Dim IsForgent_2_0 As Boolean = CSSharedFunctions.CC_IsForgent2_0(common.Windows(0))

        Dim mlb As MultilevelBom

        ' The parent assembly instruction entry is added at level 1 before any part routine runs.
        ' The work order type below is attached to it.
        mlb = New MultilevelBom("Parent Window Assembly Instructions", 1)
        common.MultiLevelBOM.Add(mlb)
        Dim myUnitType As String = ""

        ' Field service orders read the unit type from the "Replacement Item" answer instead of
        ' "Unit Type".
        If CSSharedFunctions.CC_IsFieldService(common.Windows(0)) Then
            myUnitType = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item")
        Else
            myUnitType = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type")
        End If


        ' Only an exact "Parts Only" answer gives a parts-only work order. Any other value,
        ' including an empty one, is treated as a complete unit.
        If myUnitType <> "Parts Only" Then
            AddNewAssembyInstruction(mlb, "Work Order Type", "Complete Unit")
        Else
            AddNewAssembyInstruction(mlb, "Work Order Type", "Parts Only")
        End If

        ' VB gives And higher precedence than Or, so each source line here is its own And group
        ' and the groups are joined by Or. For example, any interior casing answer other than ""
        ' or "None" is enough on its own. None of these operators short-circuit, so every
        ' comparison is evaluated.
        If sInteriorCasingInclude <> "" And sInteriorCasingInclude <> "None" Or _
            SeriesName = "Windquest Series" And clip <> "None" And clip <> "" Or _
            SeriesName = "Forgent Series" And (myAns = strjambdepth) Or _
            SeriesName = "Forgent Series" And myAns2 <> "" Or _
            SeriesName = "Teutonic Series" And (myInstallMethod = "Installation Clip" And clip <> "None") Or _
            SeriesName = "Forgent Series" And clip <> "None" Then

            VinylAddInteriorAccessoryParts(common)

            ' The stop protector is added whenever stops are not "Yes, Applied", and that includes
            ' a blank answer.
            If StopType <> "Yes, Applied" Then
                GetForgent_StopProtector(common)
            End If

        End If

        ' A blank answer or "No Casing" adds nothing. Any other answer adds the exterior casing
        ' parts.
        Select Case strExteriorCasingInclude
            Case Is = "", "No Casing"
                'do nothing
                Exit Select
            Case Else
                VinylAddExteriorCasingParts(common)
        End Select

        Dim sInstallationPrep As String = GetQuestionCurrentBackEndValue( _
                                        CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                                        "Casing-Jambs-Trim", "Installation Prep")

        Dim myPrepforInstall As String = GetQuestionCurrentBackEndValue( _
                              CType(common.Windows(0).ParentWrapping, VSAWrapping), _
                              "Casing-Jambs-Trim", "Prep for Installation")

        ' This check does not depend on the exterior casing answer above. When both apply,
        ' VinylAddExteriorCasingParts runs twice in the same call.
        If sInstallationPrep = "Remove Fin and Drill with Sill Frame Expander" Then
            VinylAddExteriorCasingParts(common)
        End If


        ' Bow and bay units never get extension jambs from this block. They get their parts
        ' through VinylAddBowBayParts below instead.
        If (myAns <> strjambdepth And strjambdepth <> "") And Not isBow And Not isBay And Not isBayDoubleHung Then
            VinylAddExtensionJambParts(common)
        Else
            Dim unitModel As String
            ' On Forgent, when the jamb base matches the jamb depth, applied stops (any answer
            ' containing "Yes") still need extension jambs. Otherwise only the Glastra model gets
            ' jamb filler.
            If (myAns = strjambdepth And strjambdepth <> "") And Not isBow And Not isBay And Not isBayDoubleHung And SeriesName = "Forgent Series" Then
                unitModel = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model")
                If StopType.Contains("Yes") Then
                    VinylAddExtensionJambParts(common)
                ElseIf unitModel = "Glastra" Then
                    VinylAddForgentJambFillerParts(common)
                End If
            End If
        End If

        ' This is a case-sensitive substring match, so any prep answer containing "Expander" adds
        ' the frame expander parts.
        If myPrep.Contains("Expander") Then
            VinylAddReplacementUnitFrameExpanderParts(common)
        End If

        If isBow Or isBay Or isBayDoubleHung Then
            VinylAddBowBayParts(common)
        End If

        ' The skid board is added for every vinyl order, whatever the answers.
        VinylAddSkidBoard(common)

        AddWrappingAssemblyInstructions(common)


    End Sub

End Class 'BillOfMaterials_Wrapping
