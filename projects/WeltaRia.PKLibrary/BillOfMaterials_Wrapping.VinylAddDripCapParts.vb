Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports WeltaRia
Imports TormeVex
Imports TormeVex.GeneralMath
Imports ZALDETIA.ProductionKit.SharedLibrary
Imports ZALDETIA.Windows.ClassLibrary

Partial Public Class BillOfMaterials_Wrapping

    Inherits VSAPKLibrary

#Region "Vinyl Private Methods"

#Region " Drip Cap "

    ''' <summary>
    ''' Only the first window of a mull group does any work, so each group is handled once. Only
    ''' Head segments produce a part. If no configurations come back, the method exits before the
    ''' BOM is registered.
    ''' </summary>
    Private Sub VinylAddDripCapParts(ByVal common As AVSACommon)

        ' This method adds the parts for all multilevel BOMs for Drip Cap Parts

        ' DESCRIPTION OF METHOD:
        '
        ' This method runs once per mull group, for the first window of the group.
        ' The configurations are gathered based on the spans of the mull group.
        '
        ' For the head multimodule of each configuration we will:
        '   * Add a part
        '   * Add a part instruction(s) to indicate where the part is going
        '   * Populate the part with part instructions for the attributes for the relevant module
        '
        ' PLEASE NOTE this module will include a call to a lookup table for Drip Cap per the request of plant 8

        ' ----  VARIABLE DECLARATION ---- 

        'A reference to all of the mull groups
        Dim objVSMullGroupAssn As MullHelpers.SubMullGroup

        ' A temp object to hold multilevel BOM 
        Dim addToMll As MultilevelBom
        Dim dripCapBom As TormeVex.MultilevelBomPart                                                   ' Temp bom part
        Dim dripCapBomInst As MultilevelBomInstruction                                                          ' Temp bom part instruction

        ' For collecting the configurations / config data by spans through the wrapping
        Dim myComps() As CompSegment

        ' For collecting details of rotated or configurations
        Dim myRotComps() As CompSegment

        ' Attribute variables
        Dim strAttrColor As String
        Dim strAttrExtCoat As String
        Dim strAttrUnit As String
        Dim strAttrSeriesName As String

        ' Get the attributes for strings for color if coated
        Dim strAttrColorCase As String          ' For Case, full text such as "WC057 Dark Bronze"

        ' For lookup values and the part length
        Dim strLookupAttributeValue As String
        Dim strPartLength As String
        Dim strSQLGeneric As String

        ' For acquiring drip cap attributes intially to iterate through them
        Dim strSQLSelDripCapLookup As String

        Dim strTemp2 As String ' trivial temp var # 2

        Dim strTempPartDescription As String ' For holding string length for part description

        ' For detecting a flush mull
        Dim tempBool As Boolean

        ' OBJECT REFERENCE IS USED FOR MULL GROUPS

        ' -- START with assignment for the group --
        objVSMullGroupAssn = MullHelpers.GetSMGFromWindow(common.Windows.Item(0))

        ' -- START iterate for each of the mull groups in wrapping eliminating duplicate iterations --
        If objVSMullGroupAssn.WIDs.Item(0) Is common.Windows.Item(0) Then

            ' # CALCULATE LINEAR DRIP CAP FOOTAGE FOR WHOLE MULL GROUP #

            'Calculate Linear Drip Cap Footage for Mull Group
            Dim mullGroupLinDripCap As Single = 0
            For Each win As WeltaRia.AWindow In objVSMullGroupAssn.WIDs
                ' Sums the per-unit drip cap length over every window in the group, whatever its
                ' orientation. This total is later used as the cut length of each head part.
                mullGroupLinDripCap += CSSharedFunctions.CustomValue("ReturnManawaDripCapLengthPerUnit", common, win)
            Next

            ' Get the attributes for strings for color if coated
            strAttrColorCase = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Species-Finish-Color", "Exterior Color", True)

            strAttrExtCoat = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Species-Finish-Color", "Exterior Coating", True)

            strAttrUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Model", True)
            strAttrColor = strAttrColorCase
            strAttrSeriesName = common.Windows.Item(0).SeriesName.ToString
            strLookupAttributeValue = ""
            ' The string defaults to "0" and is replaced by the lookup result for each head
            ' segment.
            strPartLength = "0"
            strSQLSelDripCapLookup = ""
            strSQLGeneric = ""
            addToMll = Nothing

            ' -- SELECT DRIP CAP LOOKUP --

            ' Create an instance of the object with the backend values
            dripCapBomInst = New MultilevelBomInstruction("Part Type", "Drip Cap")


            ' # LINEAR DRIP CAP ASSIGNMENT #

            ' -- START GATHER CONFIGURATIONS --

            ' Get the configuration for the spans as drip caps / bottom plates are only variant by the length of jambs required
            myComps = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(objVSMullGroupAssn.WIDs, False, False, True)

            ' Handle gathering configurations errors by exiting routine
            If myComps Is Nothing Then Exit Sub

            ' -- END GATHER CONFIGURATIONS --


            ' -- START MULTILEVEL BOM ASSIGNMENT --

            ' Assign / establish multilevel BOMs
            If common.MultiLevelBOM.Item("Mull Components") Is Nothing Then
                ' A new BOM is filled with parts first and registered at the end of the method.
                addToMll = New MultilevelBom("Mull Components", 1)
            Else
                addToMll = common.MultiLevelBOM.Item("Mull Components")
            End If

            ' -- END MULTILEVEL BOM ASSIGNMENT --


            ' -- START ITERATION THROUGH CONFIGURATIONS --

            ' Calculate the component lengths and rotate configuration components
            myRotComps = CSSharedFunctions.RotateCompSegments(SharedLibrary.CalcComLengthHelpers.CalcCompLengths(myComps, VinylGetWrappingCompSettings(common, addToMll, "Drip Cap")))

            '** HANDLE THE RECTANGLES OF THE PERIMETERS **

            'For each of the unique configurations, we will walk through the MultiModules
            For Each singleMultiModule As CompSegment In myRotComps

                ' --- CREATE PART AND SEGMENT ---

                ' Create an instance of the object with established part type
                dripCapBom = New TormeVex.MultilevelBomPart("Drip Cap", 1)

                ' **** PART DESCRIPTION ****

                strTempPartDescription = singleMultiModule.Orientation.ToString

                '-------- START TOP RECTANGLE DRIP CAP ---------

                If strTempPartDescription = "Head" Then

                    dripCapBom.Description = "Drip Cap " + strAttrColor

                    addToMll.Parts.Add(dripCapBom)

                    ' Lookup chain: group 214 maps the series to a profile, and the group 215 row
                    ' for that profile supplies the stock length in Attr2. Single quotes are
                    ' doubled for the SQL literal.
                    strLookupAttributeValue = CommonConstants.PK_LookupAttribute(common.Windows.Item(0), "214", strAttrSeriesName, "Drip Cap", "-")

                    strSQLSelDripCapLookup = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(strLookupAttributeValue, "'", "''") & "'"
                    strPartLength = DataLookupAttr(strSQLSelDripCapLookup, "Attr2")

                    ' The part ID comes from group 215, keyed on profile, length and color. Parts
                    ' with equal values share an ID.
                    strSQLGeneric = CommonConstants.PK_LookupAttribute(common.Windows.Item(0), "215", strLookupAttributeValue, strPartLength, strAttrColorCase)

                    ' Add part instruction for Profile
                    AddBomPartInstruction(dripCapBom, addToMll, "Profile", strLookupAttributeValue)

                    ' Determine Part Length Display
                    AddBomPartInstruction(dripCapBom, addToMll, "Part Length", strPartLength)

                    ' Add the part length part instruction if the length was a number to display as a fraction
                    If IsNumeric(strPartLength) Then
                        ' Rounds to the nearest 1/64 and appends an inch mark, so 36.2 becomes 36
                        ' 13/64".
                        strTemp2 = ConvertDecimalToFraction(CSng(strPartLength), 0.015625F, GeneralMath.RoundDirection.Nearest) + Chr(34)
                        AddBomPartInstruction(dripCapBom, addToMll, "Part Length (Fractional Inches)", strTemp2)
                    End If

                    ' Quantity starts at 1 and may be raised to 2 below when the run exceeds the
                    ' stock length.
                    AddBomPartInstruction(dripCapBom, addToMll, "Quantity", 1)

                    ' # CSE-7314 WRAPPING CHANGES: ADD THE PART INSTRUCTION FOR THE LOOKUP TABLE COLOR FOR DRIP CAP #
                    AddBomPartInstruction(dripCapBom, addToMll, "Color", strAttrColorCase)

                    ' # ALT-ADP-15 DRIP CAP - NEED TO CALCULATE AND INSERT PART CUT LENGTH INSTRUCTION #
                    VinylPopulateGeoBomInstructionValues(common.Windows.Item(0), dripCapBom, addToMll, singleMultiModule)

                    ' Set the ID for the part based on key part characteristics
                    dripCapBom.ID = strSQLGeneric

                    ' Check for a loose drip cap and part instruction if needed - ADDED FOR CSE-7161 AS REQUESTED
                    For Each MullGroupMull As WeltaRia.Mull In objVSMullGroupAssn.Mulls

                        ' The first and third tests together pass only Standard mulls, plus
                        ' FieldFabricated mulls on Windquest Series. The mull must also touch at
                        ' least one window on either side.
                        If (MullGroupMull.MullType = WeltaRia.MullTypes.FieldFabricated Or MullGroupMull.MullType = WeltaRia.MullTypes.Standard Or MullGroupMull.MullType = WeltaRia.MullTypes.Narrow) _
                                  AndAlso (MullGroupMull.LeftWindows.Count > 0 Or MullGroupMull.RightWindows.Count > 0) _
                                  AndAlso (MullGroupMull.MullType = WeltaRia.MullTypes.Standard Or (common.Windows.Item(0).SeriesName.ToString = "Windquest Series" And MullGroupMull.MullType = WeltaRia.MullTypes.FieldFabricated)) Then

                            ' Add confirmed check for a flush mull - CSE-7161
                            ' If the mull is a field fabricated flush mull, no loose drip cap is added
                            tempBool = False
                            ' A field fabricated mull whose answer contains "Flush" adds no loose
                            ' drip cap. A mull with no current answer is treated as not flush.
                            If MullGroupMull.CurrentAnswer IsNot Nothing AndAlso MullGroupMull.CurrentAnswer.BackendName.Contains("Flush") And MullGroupMull.MullType = WeltaRia.MullTypes.FieldFabricated Then
                                tempBool = True
                            End If

                            If tempBool = False Then

                                AddBomPartInstruction(dripCapBom, addToMll, "Loose Drip Cap", "Yes")
                                AddBomPartInstruction(dripCapBom, addToMll, "Field Mull Wood/Metal 1", "True")
                                ' Exit For stops at the first qualifying mull, so the loose drip
                                ' cap instructions are added at most once per part.
                                Exit For

                            End If

                        End If

                    Next

                    ' First ensure that part instruction is not already in place
                    If dripCapBom.Instructions("Cut Length") Is Nothing Then
                        ' The summed drip cap length for the whole mull group is only a fallback,
                        ' used when no earlier step added a Cut Length. For example, three windows
                        ' at 36 each give "108".
                        AddNewPartInstruction(dripCapBom, addToMll, "Cut Length", CStr(mullGroupLinDripCap))
                    End If

                    ' Both instructions must exist and hold numbers before any quantity math runs.
                    ' A non-numeric lookup length skips this whole block.
                    If Not dripCapBom.Instructions("Part Length") Is Nothing And Not dripCapBom.Instructions("Cut Length") Is Nothing Then
                        If IsNumeric(dripCapBom.Instructions("Part Length").Value) And IsNumeric(dripCapBom.Instructions("Cut Length").Value) Then

                            Dim dtemp As Single = CSng(dripCapBom.Instructions("Cut Length").Value)
                            Dim ptemp As Single = CSng(dripCapBom.Instructions("Part Length").Value)

                            Dim dblQty As Single = dtemp / ptemp
                            ' A zero part length makes the ratio Infinity, and this check then
                            ' leaves the part value as it was. Otherwise the value is cut length
                            ' over part length, for example 90 / 120 = 0.75.
                            If CStr(dblQty) <> "Infinity" Then dripCapBom.Value = CSng(CStr(dblQty))

                            ' When the run is longer than one stock piece, quantity and value are
                            ' forced to 2 and the cut length drops to the part length. For
                            ' example, cut 150 and part 120 first gives a ratio of 1.25, then
                            ' quantity 2 with a cut length of 120.
                            If dtemp > ptemp AndAlso dripCapBom.Instructions("Quantity") IsNot Nothing Then
                                dripCapBom.Instructions("Quantity").Value = 2
                                dripCapBom.Value = 2
                                dripCapBom.Instructions("Cut Length").Value = dripCapBom.Instructions("Part Length").Value
                                If Not dripCapBom.Instructions("Cut Length (Fractional Inches)") Is Nothing And Not dripCapBom.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                                    dripCapBom.Instructions("Cut Length (Fractional Inches)").Value = dripCapBom.Instructions("Part Length (Fractional Inches)").Value
                                End If
                            End If

                        End If
                    End If

                    ' Every head part gets this same instruction instance, created once per mull
                    ' group. A change to its value would show on all of them.
                    dripCapBom.Instructions.Add(dripCapBomInst)

                End If
                ' --- END ADD PART AND SEGMENT ---


            Next
            ' --- END MULTIMODULE LOOP PROCESSING ---

            ' This check is in the event that the head check kicks it out on other orientations.
            ' If 'mll' isn't in the Multi-level BOM items object, add it.
            If common.MultiLevelBOM.Item("Mull Components") Is Nothing Then
                ' The BOM is registered even when no head segment added a part.
                common.MultiLevelBOM.Add(addToMll)
            End If

        End If


    End Sub

#End Region ' Drip Cap

#Region " Vinyl Skid Board "

    ' *** ADDED CSE-5934 ****
    ' For Forgent Series, a 4" skid board is used for venting casement / awning windows where jambs are not applied
    '   or the jamb base equals the jamb depth; otherwise the 1-1/2" skid board is used

    ' ******** MODIFICATION CSE-8978 ********
    ' Adding the skid board to the DDB

    Private Sub VinylAddSkidBoard(ByVal common As VSACommon)

        ' This code will add the skid board where needed according to the questions

        ' Object assignment for helper mull groups
        Dim objVSMullGroupAssn As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows.Item(0))
        Dim mullGroupLinWoodSkidFt As Single = 0
        Dim boolIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(common.Windows.Item(0))

        ' View state attribute variables
        Dim viewedAttrUnit As String

        Dim strAttrSpeciesFinish As String
        Dim strAttrSill As String
        Dim strAttrDepth As String
        Dim strAttrMulled As String
        Dim strAttrHinging As String
        Dim strAttrSeriesName As String
        Dim strProductSequenceCode As String

        Dim jambSize As Single
        Dim jambDepth As Single
        ' Object is used so that the late-bound sum with the adders compiles under Option Strict
        ' Off.
        Dim objWidth As Object

        Dim blnFoundCA As Boolean
        Dim blnFoundAW As Boolean
        Dim blnFoundCSAW As Boolean

        Dim strSelectedSkidboard As String

        Dim intCounter As Integer ' For iteration through windows

        Dim sngWidth As Single
        Dim sngSkidCase As Single

        Dim sngAWFsloopAdder, sngAWFPlantStripAdder As Single

        Dim addToMll As MultilevelBom
        Dim partInstructions As MultilevelBomInstructionList

        viewedAttrUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Unit Type", True)

        ' FIELD SERVICE EXCEPTION HANDLING - SEE CSE-11069
        If boolIsFieldService = True Then

            ' VIEW STATE CORRECTION - ADDED CSE-11177
            ' For field service the "Replacement Item" question is used instead of "Unit Type"
            viewedAttrUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Replacement Item", True)

        End If

        ' Skid boards apply only to complete units and frame-only orders. For field service this
        ' value comes from the "Replacement Item" question.
        If viewedAttrUnit = "Complete Unit" Or viewedAttrUnit = "Frame Only" Then

            ' Assign / establish multilevel BOMs
            addToMll = Nothing
            ' The existing Skid Board BOM is reused, so parts accumulate across calls.
            If common.MultiLevelBOM.Item("Skid Board") Is Nothing Then
                addToMll = New MultilevelBom("Skid Board", 1)
            Else
                addToMll = common.MultiLevelBOM.Item("Skid Board")
            End If

            partInstructions = New MultilevelBomInstructionList

            strProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", common.Windows.Item(0).ParentCommon, common.Windows.Item(0))

            ' Get the series
            strAttrSeriesName = common.Windows.Item(0).SeriesName.ToString

            ' View state backend gathering
            strAttrSpeciesFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
            strAttrMulled = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
            strAttrSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
            strAttrDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)

            ' Converting for parsing logic
            jambSize = CType(CommonConstants.Frac2Num(strAttrSill), Single)
            ' Jamb base and depth are compared as numbers, so fractional answers must convert to
            ' equal values to count as equal.
            jambDepth = CType(CommonConstants.Frac2Num(strAttrDepth), Single)

            ' Get the width of the mull box
            objWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", common, common.Windows.Item(0))

            If strAttrSeriesName = "Forgent Series" Then

                strSelectedSkidboard = ""
                sngSkidCase = 0
                sngWidth = 0

                ' Check each window for a casement or awning with a vent
                For intCounter = 0 To common.Windows.Count - 1

                    strAttrHinging = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows.Item(intCounter), "Unit", "Hinging", True)

                    ' CASEMENT CHECK
                    blnFoundCA = CSSharedFunctions.CC_IsCasement(common.Windows.Item(intCounter))

                    ' AWNING CHECK
                    blnFoundAW = CSSharedFunctions.CC_IsAwning(common.Windows.Item(intCounter))

                    ' Code replaced to find ANY CSAW window with a vent
                    blnFoundCSAW = CSSharedFunctions.CC_IsAnyCSAWVenting(common.Windows.Item(intCounter))

                    ' strAttrMulled holds the "Jambs Applied" answer. A 4" board is used when a
                    ' window vents and either no jambs are applied or the jamb base equals the
                    ' jamb depth.
                    If blnFoundCSAW And (strAttrMulled = "No" Or jambSize = jambDepth) Then
                        sngSkidCase = 4
                    Else
                        sngSkidCase = 1.5
                    End If

                    ' Keeps the widest case across all windows. One venting casement or awning
                    ' that qualifies makes the whole group use the 4" board.
                    If sngSkidCase > sngWidth Then
                        sngWidth = sngSkidCase
                    End If

                Next

                If sngWidth = 4 Then
                    strSelectedSkidboard = "4"" Skid Board"
                Else
                    strSelectedSkidboard = "1-1/2"" Skid Board"
                End If

                ' Skip if there is no skid board - Per CSE-5934
                If strSelectedSkidboard <> "" Then

                    sngAWFsloopAdder = 0
                    sngAWFPlantStripAdder = 0

                    ' ************************************	MODIFICATION FOR CSE-5918 ************************************
                    ' Add the adders unless the fin is removed
                    If Not strAttrSpeciesFinish.Contains("Remove Fin") Then
                        sngAWFsloopAdder = 1.25
                        sngAWFPlantStripAdder = 1.25
                    End If

                    ' Check to see if the unit is mulled to take away adders for the left / right
                    For Each aWindow As WeltaRia.AWindow In common.Windows
                        ' A standard mull on the left of any window in the wrapping removes the
                        ' sloop adder for the whole group.
                        For Each aMull As WeltaRia.Mull In aWindow.LeftMulls
                            If aMull.MullType = WeltaRia.MullTypes.Standard Then
                                sngAWFsloopAdder = 0
                            End If
                        Next
                        ' A standard mull on the right of any window removes the plant strip
                        ' adder.
                        For Each aMull As WeltaRia.Mull In aWindow.RightMulls
                            If aMull.MullType = WeltaRia.MullTypes.Standard Then
                                sngAWFPlantStripAdder = 0
                            End If
                        Next
                    Next

                    ' Mull box width + adders, rounded to the nearest 1/2"
                    mullGroupLinWoodSkidFt = CSng(objWidth + sngAWFsloopAdder + sngAWFPlantStripAdder)
                    ' For example, a width of 47.3 plus 1.25 and 1.25 is 49.8, which rounds to 50.
                    mullGroupLinWoodSkidFt = CSng(SharedLibrary.MathHelpers.Round(mullGroupLinWoodSkidFt, 0.5, GeneralMath.RoundDirection.Nearest))

                    partInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(mullGroupLinWoodSkidFt)))
                    partInstructions.Add(New MultilevelBomInstruction("Quantity", 1))

                    ' The quantity passed is the cut length divided by 96, so 50 gives about 0.52.
                    CreatePartByLookup(addToMll, "Wood Part", "LCRAT", strSelectedSkidboard, strSelectedSkidboard, _
                                  mullGroupLinWoodSkidFt / 96, "", "Skid Board", strProductSequenceCode, partInstructions, Nothing)

                End If

            End If

            ' If the skid board BOM isn't in the Multi-level BOM items object and has parts, add it.
            If common.MultiLevelBOM.Item("Skid Board") Is Nothing Then
                ' A BOM is only registered when it has parts, so series other than Forgent leave
                ' no empty Skid Board entry. An existing BOM is already registered.
                If addToMll.Parts.Count > 0 Then common.MultiLevelBOM.Add(addToMll)
            End If

        End If

    End Sub
#End Region ' Vinyl Skid Board

#End Region ' Vinyl Private Methods

End Class
