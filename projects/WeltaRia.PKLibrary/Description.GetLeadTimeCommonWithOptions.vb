' Works out a lead time in days for a common from its first window's product type, unit level and
' selected options, passing each contributing value to GetLeadTimeValue along with dLeadTimes,
' which is rebuilt empty on every call. The inherited GetLeadTimeCommon gives the starting value,
' and the first matching branch of one ordered If/ElseIf chain may replace it; several branches
' also write their result to the first window's LeadTime and PurchasingLeadTime. A display check
' may then add days, and a rush request on the parent wrapping forces the value to 2. The returned
' value adds five days per unit of iFC, the largest extended-group factor found in the
' CC_IsLatitude/CC_IsWindquest step. SourceCommon.Windows must hold at least one window, because
' Windows(0) is read before any branch is chosen.
Imports System.Xml
Imports TormeVex
Imports WeltaRia.PKLibrary.Helpers
Imports WeltaRia.PKLibrary.Helpers.BuildHelpers
Imports WeltaRia.PKLibrary.MullHelpers
#Region " Public Class Description "
Partial Public Class Description
    Inherits NonCS_Description

#Region "Lead Time Calculation"

    ' ''<summary>
    ' ''Calculates a lead time based on the common and its options.
    ' ''</summary>
    Private Function GetLeadTimeCommonWithOptions(ByVal SourceCommon As AVSACommon, ByVal BaseLeadTime As Integer _
                                                  , ByRef dLeadTimes As Dictionary(Of CommonConstants.MilenixLeadTimeTypes,  _
                                                                                      SortedDictionary(Of Integer, List(Of String)))) As Integer

        'Zero out the lead time dictionary before we start building it
        dLeadTimes = New Dictionary(Of CommonConstants.MilenixLeadTimeTypes,  _
                                            SortedDictionary(Of Integer, List(Of String)))

        ' DivideFGC starts False and is set True only on the screen, glass, extrusion, panel
        ' insert, PDL/casing and stand-alone part paths. In the non-vinyl branch it later turns
        ' off the retractable screen surcharge and the per-glass surcharges. In the vinyl branch
        ' it is set but no later check reads it there.
        Dim DivideFGC As Boolean
        ' This base survives only when the branch below doesn't replace it. The Other Milenix
        ' Item, vinyl and Forgent wood part branches replace it only when their value is
        ' positive. The plain wood part and non-vinyl branches always replace it, even with 0.
        Dim Leadtime As Integer = MyBase.GetLeadTimeCommon(SourceCommon, BaseLeadTime)
        ' iFC keeps the largest Attr3 value matched in the extended-group loop of the vinyl
        ' branch. At the return it is multiplied by 5 and added after every override, the rush
        ' override included, so a factor of 3 adds 15 days even to a rushed item. It stays 0 on
        ' every other branch.
        Dim iFC As Single = 0

        'get the type from the first unit
        Dim CurrentWindow As AWindow = SourceCommon.Windows(0)

        'get unit type from the FIRST unit
        Dim sType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentWindow, "Unit", "Unit Type")

        'get the corresponding dimension type from the current library
        Dim sDimension As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentWindow, "Component Parts", "Component Profile")
        ' PM selects the Other Milenix Item branch, and within the non-vinyl branch the Wood
        ' Part, Other Part, Special Order Item and By Part Number cases.
        Dim PM As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, SourceCommon.Windows(0))

        ' Reset here so that every flag test below begins from False, whichever branch runs.
        DivideFGC = False


        ' The order of the chain decides the outcome, because only the first matching test runs.
        ' Other Milenix Item is tested before any product check. CC_IsVivante comes before the
        ' vinyl/FSC test. The wood-part test with a FORGENT profile must stay ahead of the plain
        ' wood-part test, or those parts would get the plain wood-part base instead.
        If PM = "Other Milenix Item" Then
            ' templt starts at 0, so the Item Lead Time (Days) answer is used only when it is
            ' above zero. CInt rounds halves to even, so 4.5 days becomes 4 and 5.5 becomes 6
            ' before it reaches GetLeadTimeValue as a Unit entry.
            Dim templt As Integer = 0
            If SourceCommon.Windows(0).QuestionGroups("Item") IsNot Nothing Then
                If SourceCommon.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)") IsNot Nothing Then
                    Dim tempBusinessDays As Single = SourceCommon.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)").CurrentFloatValue
                    If tempBusinessDays > templt Then
                        templt = GetLeadTimeValue(CInt(tempBusinessDays), "Other Milenix Item", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                        Leadtime = templt
                    End If
                End If
            End If
        ElseIf CC_IsVivante(SourceCommon.Windows(0)) Then
            ' For field-service windows the Replacement Item answer takes the place of Unit Type,
            ' so a field-service glass replacement is priced as a loose item.
            Dim isFieldService = CC_IsFieldService(SourceCommon.Windows(0))
            Dim replacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Replacement Item")
            Dim unitLevel = sType
            If isFieldService Then
                unitLevel = replacementItem
            End If


            Dim FC_UnitAndRushTimes As Integer = 0
            Dim FC_Conslidated_unit_Leadtime As Integer = 0
            ' The unit level picks one of three keys: Complete Unit gets the door/window base, the
            ' four loose levels share the loose base, and any other value, an empty answer
            ' included, falls to the subassembly base. Each key is passed to GetLeadTimeValue as a
            ' Unit entry against dLeadTimes.
            If unitLevel = "Complete Unit" Then
                FC_UnitAndRushTimes = GetLeadTimeValue("Fort Collins - Door/Window Base Lead Time", "Fort Collins - Door/Window", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            ElseIf unitLevel = "Glass Only" Or unitLevel = "Grille Only" Or unitLevel = "Screen Only" Or unitLevel = "Component Part Kit" Then
                FC_UnitAndRushTimes = GetLeadTimeValue("Fort Collins - Loose Base Lead Time", "Fort Collins - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            Else
                FC_UnitAndRushTimes = GetLeadTimeValue("Fort Collins - Subassembly Base Lead Time", "Fort Collins - Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            End If

            ' FC_Conslidated_unit_Leadtime starts at 0, so this keeps the larger of zero and the
            ' looked-up value; a negative lookup leaves it at 0.
            If FC_UnitAndRushTimes > FC_Conslidated_unit_Leadtime Then
                FC_Conslidated_unit_Leadtime = FC_UnitAndRushTimes
            End If


        ElseIf (CC_IsVinyl(SourceCommon.Windows(0)) Or CC_IsFSCSlidingDoor(SourceCommon.Windows(0)) Or CC_IsFSCSlidingDoorTransom(SourceCommon.Windows(0)) Or CC_IsFSCExteriorDoor(SourceCommon.Windows(0)) Or CC_IsFSCSwingingDoorTransom(SourceCommon.Windows(0))) Then
            ' kVinylBuildingIds will hold the pipe-separated entries of the quote header's
            ' Configurable28 attribute. It stays Nothing when the header or attribute is absent,
            ' and then the extended-group loop below finds nothing to match.
            Dim kVinylBuildingIds() As String = Nothing
            Dim Configurable28 As String = ""
            ' Every link from LibraryObject down to QuoteHeaderXML is checked before use. If any
            ' link is Nothing, kVinylBuildingIds stays Nothing and Configurable28 stays empty, so
            ' loose parts below fall to the fallback code value.
            If Not LibraryObject Is Nothing AndAlso Not LibraryObject.Quote Is Nothing AndAlso Not LibraryObject.Quote.QuoteHeader Is Nothing AndAlso Not LibraryObject.Quote.QuoteHeader.QuoteHeaderXML Is Nothing Then
                Dim xdQHD As New XmlDocument()
                ' With no resolver set, LoadXml does not fetch external DTDs or entities named in
                ' the header text.
                xdQHD.XmlResolver = Nothing

                ' LoadXml throws on an empty string, so an empty header skips parsing and leaves
                ' both values at their defaults.
                If Not (LibraryObject.Quote.QuoteHeader.QuoteHeaderXML.ToString = "") Then
                    xdQHD.LoadXml(LibraryObject.Quote.QuoteHeader.QuoteHeaderXML.ToString())
                    ' Both XPaths are absolute and end at an attribute node; SelectSingleNode
                    ' returns Nothing when any step is missing, which the two checks below handle.
                    Dim ndVinylLeadTime As XmlNode = xdQHD.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/Configurable28/@Value")
                    Dim ndSpringOddFFLagIn As XmlNode = xdQHD.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/Configurable30/@Value")

                    If Not ndVinylLeadTime Is Nothing Then
                        ' Split on "|" turns a value such as "AB=12|CD=20" into two entries. Each
                        ' entry is later split on "=", so every entry that matches a group must
                        ' carry a number after its first "=".
                        kVinylBuildingIds = Split(ndVinylLeadTime.Value.ToString, "|")
                    End If

                    If Not ndSpringOddFFLagIn Is Nothing Then
                        ' When present, this value chooses the loose-part key further down by
                        ' comparison with codes such as W3, MSE, W4, MC, MSC, W5, MNE and MNC.
                        Configurable28 = ndSpringOddFFLagIn.Value.ToString
                    End If
                End If
            End If

            Dim vinylLeadTime = 0

            'Imported master default products to PK - Manawa and Bradedor vinyl products
            Dim bIsMaw As Boolean = False
            ' bIsMaw becomes True if any client grouping carries IntegrationID FGNTA. The loop
            ' does not stop early, but later matches cannot change the result. A missing
            ' clientInfo or Groupings leaves the flag False and selects key B.
            If (SourceCommon.Windows(0).clientInfo IsNot Nothing) AndAlso (SourceCommon.Windows(0).clientInfo.Groupings IsNot Nothing) Then

                For Each vClientGroup As ClientGrouping In SourceCommon.Windows(0).clientInfo.Groupings
                    If vClientGroup.IntegrationID = "FGNTA" Then
                        bIsMaw = True
                    End If
                Next
            End If

            ' The flag only chooses between the two base keys; both are recorded as Unit entries,
            ' and the chosen value becomes vinylLeadTime for the rest of this branch.
            If bIsMaw Then
                'we need to base lead time from Base Lead Time A instead of mf
                vinylLeadTime = GetLeadTimeValue("Base Lead Time A", "Manawa A", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            Else
                'Look up the base lead time from the quote only if we are a non configured unit
                vinylLeadTime = GetLeadTimeValue("Base Lead Time B", "Manawa B", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            End If

            ' A zero or negative lookup keeps the inherited base in Leadtime, but the unit fields
            ' below still receive it.
            If vinylLeadTime > 0 Then
                Leadtime = vinylLeadTime
            End If

            'Unit level lead times overwrite our incoming lead times for them
            SourceCommon.Windows(0).LeadTime = vinylLeadTime
            ' These unit fields take vinylLeadTime before the Forgent additions below, so those
            ' additions reach Leadtime but not these fields. The loose, screen and glass steps
            ' further down may overwrite both fields again.
            SourceCommon.Windows(0).PurchasingLeadTime = vinylLeadTime


            ' The extended-group step reads every window of the common, not only the first. For
            ' each window it reads the comma-separated Extended Leadtime Group answer from the
            ' Unit group and tests each group name against every header entry.
            If CC_IsLatitude(SourceCommon.Windows(0)) Or CC_IsWindquest(SourceCommon.Windows(0)) Then
                Dim uw As AWindow
                For i As Integer = 0 To SourceCommon.Windows.Count - 1
                    uw = SourceCommon.Windows(i)
                    Dim gpWinUnit As QuestionGroup = uw.QuestionGroups("Unit")
                    If Not gpWinUnit Is Nothing Then
                        Dim qLgLt As Question = gpWinUnit.Questions("Extended Leadtime Group")
                        If Not qLgLt Is Nothing Then
                            Dim svWinLgLt As String = qLgLt.CurrentStringValue
                            If svWinLgLt <> "" Then
                                ' A value such as "G1, G2" splits into two names, and Trim removes
                                ' the spaces; empty names left by a trailing comma are skipped at
                                ' the check below.
                                Dim asWinLgLt() As String = Split(svWinLgLt, ",")
                                For iWinLgLt As Integer = 0 To UBound(asWinLgLt)
                                    Dim fGroup As Single = 0
                                    Dim dActualLeadTime As Single = 0
                                    Dim sString As String = Trim(asWinLgLt(iWinLgLt))
                                    Dim dr As DataRow
                                    If sString <> "" Then
                                        Dim i2 As Integer = 0
                                        If Not kVinylBuildingIds Is Nothing Then
                                            ' Every header entry is scanned for every group, using
                                            ' a substring test. A short group name can therefore
                                            ' match several entries, and each match runs its own
                                            ' query and may raise iFC.
                                            Do While UBound(kVinylBuildingIds) >= i2
                                                Dim kBuildingId As String = kVinylBuildingIds(i2)
                                                If kBuildingId.Contains(sString) Then
                                                    Dim nCatId As Integer = 259
                                                    ' The query reads attribute rows in GroupID 259
                                                    ' whose Attr1 equals the group name. Single quotes
                                                    ' in the name are doubled so the literal stays one
                                                    ' SQL string. FillAttributeDataset fills
                                                    ' dtVinylLeadTime, which the loop below reads.
                                                    Dim sSQL As String = "SELECT Attr1, Attr2, Attr3 FROM Attributes"
                                                    sSQL &= " WHERE GroupID = " & nCatId
                                                    sSQL &= " AND Attr1 = '" & If(sString, "").Replace("'", "''") & "'"
                                                    Dim dtVinylLeadTime As DataTable = Nothing
                                                    FillAttributeDataset(sSQL, dtVinylLeadTime)
                                                    ' The text after "=" in the matched entry is
                                                    ' converted to Single as fSO. An entry without "="
                                                    ' has no second element, and the index would throw.
                                                    Dim asAttr() As String = Split(kVinylBuildingIds(i2), "=")
                                                    Dim fSO As Single = CType(asAttr(1), Single)
                                                    For Each dr In dtVinylLeadTime.Rows
                                                        If dr IsNot Nothing Then
                                                            Dim fVOS As Single = CType(dr("Attr2"), Single)
                                                            Dim fBize As Single = CType(dr("Attr3"), Single)
                                                            ' A row applies when the entry's number reaches
                                                            ' Attr2. For example, an entry value of 12 with a
                                                            ' row of Attr2 10 and Attr3 3 applies: 3 is recorded
                                                            ' and becomes iFC if it is the largest so far, which
                                                            ' adds 15 days at the return.
                                                            If fSO >= fVOS Then
                                                                ' The return value is discarded. The call is kept
                                                                ' only for the Group entry it makes in dLeadTimes;
                                                                ' the factor itself travels through iFC.
                                                                GetLeadTimeValue(CInt(fBize), "Latitude/Windquest", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                                                If fBize > iFC Then
                                                                    iFC = fBize
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                                i2 += 1
                                            Loop
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            ElseIf CC_IsForgent(SourceCommon.Windows(0)) Or (CC_IsFSCSlidingDoor(SourceCommon.Windows(0)) Or CC_IsFSCSlidingDoorTransom(SourceCommon.Windows(0))) Then
                ' The Forgent additions build on vinylLeadTime, and each step feeds its total to
                ' GetLeadTimeValue as a Group entry. The Fentech code applies only to Complete
                ' Unit and Frame Only; the triple-sliding code applies only when the unit is not
                ' Fentech.
                If CC_IsFenTechUnit(SourceCommon.Windows(0)) = True Then
                    If sType = "Complete Unit" Then
                        vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Fentech"), "Forgent Fentech", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    ElseIf sType = "Frame Only" Then
                        vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Fentech"), "Forgent Fentech", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    End If
                ElseIf CC_IsForgentTripleSlidingWindow(SourceCommon.Windows(0)) = True Then
                    vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Triple Sliding"), "Forgent Triple Sliding", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                End If
                Dim tStructure As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Frame", "Interior")
                ' Frame_Finish is the finish from the interior frame description, and
                ' FrameExt_Finish is the Extension Jamb Finish answer. Either one being a
                ' stain-with-sealer or an interior-paint finish adds the paint code once.
                Dim Frame_Finish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Frame", "Interior").Finish
                Dim FrameExt_Finish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Species-Finish-Color", "Extension Jamb Finish")

                ' Worked through: a base of 20 with a Fentech code of 5 gives 25, and an interior
                ' paint code of 7 on top gives 32, before any glass surcharge.
                If Frame_Finish = "Stain with Double Coat Sealer" Or Frame_Finish = "Interior Paint" Or FrameExt_Finish = "Stain with Double Coat Sealer" Or FrameExt_Finish = "Interior Paint" Then
                    vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Interior Paint"), "Forgent Interior Paint", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                End If

                ' The three flags collect glass conditions across all windows, so one laminated
                ' lite anywhere in the common is enough to add the laminated surcharge.
                Dim bLaminated As Boolean = False
                Dim bGrayGlass As Boolean = False
                Dim bSpandralGlass As Boolean = False

                'Any unit can have a lami or gray, look at the subunit level
                For i As Integer = 0 To SourceCommon.Windows.Count - 1
                    ' Only subunits whose SubUnitType is Glass are read; other subunit types never
                    ' set a flag.
                    For Each subU As AWindow In SourceCommon.Windows(i).SubUnits
                        If subU.SubUnitType = SubUnitTypes.Glass Then
                            Dim glProductType = CSSharedFunctions.GetQuestionCurrentBackEndValue(subU, "Glass", "Glass Type")
                            Dim glassOpOb = CSSharedFunctions.GetQuestionCurrentBackEndValue(subU, "Glass", "Obscure / Opaque Glass")
                            ' Laminated and gray are exclusive within one subunit because of the
                            ' ElseIf, but spandrel is tested on its own. Across subunits, the
                            ' flags only ever turn True.
                            If glProductType.Contains("Lami") Then
                                bLaminated = True
                            ElseIf glProductType.contains("Graylite 14") Then
                                bGrayGlass = True
                            End If
                            If glassOpOb.Contains("Spandrel") Then
                                bSpandralGlass = True
                            End If
                        End If
                    Next
                Next

                ' Only one glass surcharge is added, in the priority laminated, then gray, then
                ' spandrel. Laminated has no effect on unit types other than Complete Unit, Sash
                ' Only and Glass Only; Glass Only uses its own code. Continuing the example, 32
                ' plus a laminated code of 10 gives 42.
                If bLaminated = True Then
                    If sType = "Complete Unit" Then
                        vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Lami Glass"), "Lami Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    ElseIf sType = "Sash Only" Then
                        vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Lami Glass"), "Lami Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    ElseIf sType = "Glass Only" Then
                        vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Lami Glass Only"), "Lami Glass Only", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    End If
                ElseIf bGrayGlass = True Then
                    vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Gray Glass"), "Gray Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                ElseIf bSpandralGlass = True Then
                    vinylLeadTime = GetLeadTimeValue(vinylLeadTime + DataAccess.GetLeadTimeCodeValue("Forgent - Spandrel Glass"), "Spandrel Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                End If
                ' A positive total replaces Leadtime, so in the example the result is 42 while the
                ' unit fields keep 20.
                If vinylLeadTime > 0 Then
                    Leadtime = vinylLeadTime
                End If
            End If

            ' As in the CC_IsVivante branch, field service swaps Replacement Item in for Unit Type
            ' when choosing the loose handling below.
            Dim isFieldService = CC_IsFieldService(SourceCommon.Windows(0))
            Dim replacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Replacement Item")
            Dim unitLevelSpace = sType
            If isFieldService Then
                unitLevelSpace = replacementItem
            End If

            ' Loose, screen and glass pricing is skipped for Forgent units and for field-service
            ' units, so those keep the value reached above.
            If Not CC_IsForgent(SourceCommon.Windows(0)) AndAlso Not isFieldService Then
                ' Grille Only, Component Part Kit and Sash Only all use the loose base key when
                ' Configurable28 holds one of the listed codes. Any other value, including empty,
                ' uses the fallback code value directly.
                If unitLevelSpace = "Grille Only" Or unitLevelSpace = "Component Part Kit" Or unitLevelSpace = "Sash Only" Then
                    If Configurable28 = "W3" Or Configurable28 = "MSE" Then
                        vinylLeadTime = GetLeadTimeValue("Manawa - Loose Base Lead Time", "Manawa - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf Configurable28 = "W4" Or Configurable28 = "MC" Or Configurable28 = "MSC" Then
                        vinylLeadTime = GetLeadTimeValue("Manawa - Loose Base Lead Time", "Manawa - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf Configurable28 = "W5" Or Configurable28 = "MNE" Or Configurable28 = "MNC" Then
                        vinylLeadTime = GetLeadTimeValue("Manawa - Loose Base Lead Time", "Manawa - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Else
                        ' This value comes straight from DataAccess and is not passed through
                        ' GetLeadTimeValue, so it adds no entry to dLeadTimes.
                        vinylLeadTime = DataAccess.GetLeadTimeCodeValue("Manawa - Cut Off Wednesday, Ship Monday")
                    End If

                    If vinylLeadTime > 0 Then
                        Leadtime = vinylLeadTime
                    End If

                    'Unit level lead times overwrite our incoming lead times for them
                    SourceCommon.Windows(0).LeadTime = vinylLeadTime
                    SourceCommon.Windows(0).PurchasingLeadTime = vinylLeadTime
                ElseIf unitLevelSpace = "Screen Only" Then
                    ' Screen Only asks GetLeadtime_ComponentParts for the screen value and records
                    ' it as a Unit entry. Like the glass case, it replaces both unit fields and
                    ' sets DivideFGC.
                    vinylLeadTime = GetLeadTimeValue(GetLeadtime_ComponentParts(SourceCommon, "Screen"), "Screen Only", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)

                    If vinylLeadTime > 0 Then
                        Leadtime = vinylLeadTime
                    End If

                    'Unit level lead times overwrite our incoming lead times for them
                    SourceCommon.Windows(0).LeadTime = vinylLeadTime
                    SourceCommon.Windows(0).PurchasingLeadTime = vinylLeadTime

                    DivideFGC = True
                ElseIf unitLevelSpace = "Glass Only" Then
                    ' The glass key and the label are both "Glass Only"; a positive value replaces
                    ' Leadtime, and the unit fields are written either way.
                    vinylLeadTime = GetLeadTimeValue("Glass Only", "Glass Only", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)


                    If vinylLeadTime > 0 Then
                        Leadtime = vinylLeadTime
                    End If

                    'Unit level lead times overwrite our incoming lead times for them
                    SourceCommon.Windows(0).LeadTime = vinylLeadTime
                    SourceCommon.Windows(0).PurchasingLeadTime = vinylLeadTime

                    DivideFGC = True
                End If
            End If

        ElseIf (CC_IsStandAloneComponentPartsWoodPart(SourceCommon.Windows(0)) = True And sDimension.Contains("FORGENT")) Then


            ' This branch handles stand-alone wood parts whose Component Profile back-end value
            ' contains FORGENT. If the Component Parts group is missing, nothing below runs and
            ' Leadtime keeps the inherited base.
            Dim ComponentParts As QuestionGroup = SourceCommon.Windows(0).QuestionGroups("Component Parts")
            Dim componentPartsProfile As String = ""
            Dim componentPartsFinishType As String = ""
            Dim Manawa_LeadTimes As Integer = 0
            If ComponentParts IsNot Nothing Then
                ' Only visible questions are read, and matching is by display name. A hidden
                ' Finish Type leaves componentPartsFinishType empty, so no paint days are added.
                For Each comp_Part As Question In ComponentParts.Questions.VisibleQuestions
                    If comp_Part.DisplayName = "Component Profile" Then
                        componentPartsProfile = comp_Part.CurrentAnswer.StringValue
                    End If
                    If comp_Part.DisplayName = "Finish Type" Then
                        componentPartsFinishType = comp_Part.CurrentAnswer.StringValue
                    End If
                Next

                'Imported master default products to PK - Manawa and Bradedor vinyl products
                Dim bIsMaw = False
                If (SourceCommon.Windows(0).clientInfo IsNot Nothing) AndAlso (SourceCommon.Windows(0).clientInfo.Groupings IsNot Nothing) Then

                    For Each vClientGroup As ClientGrouping In SourceCommon.Windows(0).clientInfo.Groupings
                        If vClientGroup.IntegrationID = "FGNTA" Then
                            bIsMaw = True
                        End If
                    Next
                End If
                ' The same FGNTA grouping scan as in the vinyl branch chooses between the A and B
                ' base keys here.
                If bIsMaw Then
                    'we need to base lead time from Base Lead Time A instead of mf
                    Manawa_LeadTimes = GetLeadTimeValue("Base Lead Time A", "Manawa A", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    'Look up the base lead time from the quote only if we are a non configured unit
                    Manawa_LeadTimes = GetLeadTimeValue("Base Lead Time B", "Manawa B", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If


                If componentPartsFinishType = "Stain with Double Coat Sealer" Or componentPartsFinishType = "Interior Paint" Then
                    ' A stain-with-sealer or interior-paint finish adds a fixed 10 days to the
                    ' base before recording it as a Group entry, so a base of 18 becomes 28.
                    Manawa_LeadTimes = GetLeadTimeValue(Manawa_LeadTimes + 10, "Interior Paint", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                End If

                ' A zero result leaves the inherited base in place.
                If Manawa_LeadTimes > 0 Then
                    Leadtime = Manawa_LeadTimes
                End If

            End If
        ElseIf CC_IsStandAloneComponentPartsWoodPart(SourceCommon.Windows(0)) = True Then

            ' Wood parts without a FORGENT profile take the wood-part base key directly.
            Dim nPartLT As Integer = GetLeadTimeValue("Bradedor - Wood Part Base Lead Time", "Bradedor - Wood Part", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            Leadtime = nPartLT

        ElseIf Not CC_IsVinyl(SourceCommon.Windows(0)) Then

            ' For field-service windows, Replacement Item and Replacement Component Part Type
            ' replace Unit Type and Component Part Type. This decides the glass, screen, grille,
            ' kit, PDL/casing and complete-versus-subassembly choices below.
            Dim isFieldService = CC_IsFieldService(SourceCommon.Windows(0))
            Dim model = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Model")
            Dim replacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Replacement Item")
            Dim componetType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Component Part Type")
            Dim replacementComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Replacement Component Part Type")
            Dim unitLevel = sType
            Dim componentTypeToUse = componetType
            If isFieldService Then
                unitLevel = replacementItem
                componentTypeToUse = replacementComponentPartType
            End If


            ' nUnitLT holds the latest candidate value, and nSubLT the running maximum that
            ' becomes the branch's result. Both start at 0, so a product that matches no case ends
            ' with 0.
            Dim nUnitLT As Integer = 0
            Dim nSubLT As Integer = 0

            ' Product-tree names are tested before component and product-family checks, so a Wood
            ' Part never reaches the family tests below.
            If PM = "Wood Part" Then
                nUnitLT = GetLeadTimeValue("Bradedor - Wood Part Base Lead Time", "Bradedor - Wood Part", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            ElseIf PM = "Other Part" Or PM = "Special Order Item" Then
                nUnitLT = GetLeadTimeValue("Bradedor - Loose Base Lead Time", "Bradedor - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                If SourceCommon.Windows(0).QuestionGroups("Part") IsNot Nothing Then
                    If SourceCommon.Windows(0).QuestionGroups("Part").Questions("Part Lead Time (Days)") IsNot Nothing Then
                        Dim tempBusinessDays As Single = SourceCommon.Windows(0).QuestionGroups("Part").Questions("Part Lead Time (Days)").CurrentFloatValue
                        ' The part's own day count replaces the loose base only when it is larger.
                        ' With a base of 10, an answer of 14.5 gives CInt 14 and replaces it,
                        ' while an answer of 9 keeps 10.
                        If tempBusinessDays > nUnitLT Then
                            nUnitLT = GetLeadTimeValue(CInt(tempBusinessDays), "Parts", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        End If
                    End If
                End If
            ElseIf PM = "By Part Number" Then
                If SourceCommon.Windows(0).QuestionGroups("Part") IsNot Nothing Then
                    If SourceCommon.Windows(0).QuestionGroups("Part").Questions("Part Lead Time (Days)") IsNot Nothing Then
                        Dim tempBusinessDays As Single = SourceCommon.Windows(0).QuestionGroups("Part").Questions("Part Lead Time (Days)").CurrentFloatValue
                        ' By Part Number has no base key. Without the Part group or its question,
                        ' nUnitLT stays 0; otherwise the day count is used as given, even when it
                        ' is small.
                        nUnitLT = GetLeadTimeValue(CInt(tempBusinessDays), "Parts", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    End If
                End If
            ElseIf CC_IsStandAloneComponentPartsVinylExtrusion(SourceCommon.Windows(0)) Then
                ' Extrusion parts get their value from GetLeadtime_ComponentParts and set
                ' DivideFGC, which keeps the later retractable screen and glass surcharges from
                ' running.
                nUnitLT = GetLeadTimeValue(GetLeadtime_ComponentParts(SourceCommon, "Vinyl Extrusion"), "Vinyl Extrusion", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                DivideFGC = True
            ElseIf CC_IsStandAloneComponentPartsAluminumExtrusion(SourceCommon.Windows(0)) Then
                nUnitLT = GetLeadTimeValue(GetLeadtime_ComponentParts(SourceCommon, "Aluminum Extrusion"), "Aluminum Extrusion", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                DivideFGC = True
            ElseIf CC_IsStandAloneComponentPartsPanelInsert(SourceCommon.Windows(0)) Then
                ' Panel inserts start from the panel insert code value. Only the
                ' metal-exterior/wood-interior material can switch to the mica/anodized or
                ' custom-color code.
                nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Panel Insert"), "Panel Insert", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Dim sPanelMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Component Parts", "Panel Insert Material")

                If sPanelMaterial = "Metal Exterior/Wood Interior" Then
                    Dim tStructure As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Panel Insert", "Exterior")
                    Dim pid_FinishType = tStructure.Finish

                    ' Mica or anodized finish wins over a custom color. The color test uses
                    ' StartsWith, so any color beginning with Custom qualifies.
                    If pid_FinishType = "Mica 70% Fluoropolymer" OrElse pid_FinishType = "Anodized" Then
                        nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Panel Insert - Mica/Anodized"), "Panel Insert - Mica/Anodized", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    ElseIf tStructure.Color.StartsWith("Custom") Then
                        nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Panel Insert - Custom Color"), "Panel Insert - Custom Color", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                    End If
                End If

                DivideFGC = True
            ElseIf componentTypeToUse = "PDL Kit" Or componentTypeToUse = "Exterior Casing/Accessories" Then

                ' The PDL exterior description is read first, and the Exterior Casing/Accessories
                ' description replaces it for casing parts. The material and finish tests below
                ' then read that one structure.
                Dim tStructure As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "PDL", "Exterior")
                If componentTypeToUse = "Exterior Casing/Accessories" Then
                    tStructure = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Exterior Casing/Accessories", "Exterior")
                End If
                Dim pdl_Material As String = tStructure.DW_Material


                ' Metal or aluminum parts start from the standard-color code; mica/anodized or a
                ' custom color replaces it. Every other material, including an empty one, uses the
                ' wood-part base.
                If pdl_Material = "Metal" Or pdl_Material = "Aluminum" Then
                    nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Parts - Standard Color"), "Parts - Standard Color", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)

                    Dim pdl_finish As String = tStructure.Finish
                    Dim pdl_color As String = tStructure.Color

                    If pdl_finish = "Mica 70% Fluoropolymer" OrElse pdl_finish = "Anodized" Then

                        nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Parts - Mica/Anodized"), "Parts - Mica/Anodized", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                    ElseIf pdl_color.StartsWith("Custom") Then

                        nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Parts - Custom Color"), "Parts - Custom Color", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                    End If

                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Wood Part Base Lead Time", "Bradedor - Wood Part", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If

                DivideFGC = True
            ElseIf CC_IsStandAloneComponentPartsGlass(SourceCommon.Windows(0)) Or unitLevel = "Glass Only" Then
                ' The glass value is taken directly from GetLeadtime_ComponentParts and is not
                ' passed through GetLeadTimeValue.
                nUnitLT = GetLeadtime_ComponentParts(SourceCommon, "Glass")
                DivideFGC = True
            ElseIf CC_IsStandAloneComponentPartsScreen(SourceCommon.Windows(0)) Or unitLevel = "Screen Only" Then
                nUnitLT = GetLeadtime_ComponentParts(SourceCommon, "Screen")
                DivideFGC = True
            ElseIf CC_IsStandAloneComponentParts(SourceCommon.Windows(0)) Then
                'Use the part lead time when it is given, otherwise the stand alone component and parts base lead time
                If Not SourceCommon.Windows(0).QuestionGroups("Component Parts") Is Nothing Then
                    If Not SourceCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Lead Time (Days)") Is Nothing Then
                        ' The part lead time is used only while its question is visible, so a
                        ' stale hidden answer cannot set the value.
                        If SourceCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Lead Time (Days)").Visible Then
                            Dim tempBusinessDays As Single = SourceCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Lead Time (Days)").CurrentFloatValue
                            nUnitLT = GetLeadTimeValue(CInt(tempBusinessDays), "Parts", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                            DivideFGC = True
                        End If
                    End If
                End If
                ' DivideFGC is still False on entering this branch, so False here means no visible
                ' part days were found; the pick-parts value is used instead.
                If DivideFGC = False Then
                    nUnitLT = GetLeadtime_ComponentParts(SourceCommon, "Pick Parts")
                End If
                DivideFGC = True
                ' An Express shipping branch replaces either result with the Express Ship code
                ' value.
                If SourceCommon.ShippingBranchName = "Express" Then
                    nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Express Ship"), "Express Ship", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                End If
            ElseIf unitLevel = "Grille Only" Then
                nUnitLT = GetLeadTimeValue("Bradedor - Grille Only Base Lead Time", "Bradedor - Grille Only", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            ElseIf unitLevel = "Component Part Kit" Then
                nUnitLT = GetLeadTimeValue("Bradedor - Loose Base Lead Time", "Bradedor - Loose", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
            ElseIf CC_IsFoldingDoorOrWindow(SourceCommon.Windows(0)) Then
                ' Each product family from here on splits the same way. Complete Unit takes the
                ' family's base key, and any other level, an empty one included, takes its
                ' subassembly key.
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Folding Door/Window Base Lead Time", "Bradedor - Folding Door/Window", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - FD/FW Subassembly Base Lead Time", "Bradedor - FD/FW Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsSlidingDoor(SourceCommon.Windows(0)) Or CC_IsSlidingDoorTransom(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Sliding Door Base Lead Time", "Bradedor - Sliding Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Sliding Door Subassembly Base Lead Time", "Bradedor - Sliding Door Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsSingleSliding(SourceCommon.Windows(0)) Or CC_IsDoubleSliding(SourceCommon.Windows(0)) Or CC_IsTripleSliding(SourceCommon.Windows(0)) Or CC_IsQuadSliding(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Sliding Window Base Lead Time", "Bradedor - Sliding Window", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Sliding Window Subassembly Base Lead Time", "Bradedor - Sliding Window Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsMultiSlide(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - MultiSlide Base Lead Time", "Bradedor - MultiSlide", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - MultiSlide Subassembly Base Lead Time", "Bradedor - MultiSlide Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsLiftandSlide(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Lift and Slide Base Lead Time", "Bradedor - Lift and Slide", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Lift and Slide Subassembly Base Lead Time", "Bradedor - Lift and Slide Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsTiltTurn(SourceCommon.Windows(0)) Or CC_IsTiltTurnPicture(SourceCommon.Windows(0)) Or CC_IsTiltTurnTransom(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Tilt-Turn Base Lead Time", "Bradedor - Tilt-Turn", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Tilt-Turn Subassembly Base Lead Time", "Bradedor - Tilt-Turn Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsInswingCasement(SourceCommon.Windows(0)) Or CC_IsInswingFrenchCasement(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Inswing Casement Base Lead Time", "Bradedor - Inswing Casement", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Inswing Casement Subassembly Lead Time", "Bradedor - Inswing Casement Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsVistaLuxe(SourceCommon.Windows(0)) Then
                ' CC_VistaLuxeReducedLeadTime only chooses the reduced key for complete units;
                ' subassemblies use the same subassembly key either way.
                Dim reducedLeadtime As Boolean = CC_VistaLuxeReducedLeadTime(SourceCommon.Windows(0))

                If unitLevel = "Complete Unit" Then
                    If Not reducedLeadtime Then
                        nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe Base Lead Time", "Bradedor - VistaLuxe", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Else
                        nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe Base Lead Time (Reduced)", "Bradedor - VistaLuxe (Reduced)", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    End If
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe Subassembly Base Lead Time", "Bradedor - VistaLuxe Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)

                End If

            ElseIf CC_IsVistaLuxeAL(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe AL Base Lead Time", "Bradedor - VistaLuxe AL", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe AL Subassembly Base Lead Time", "Bradedor - VistaLuxe AL Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsCasement(SourceCommon.Windows(0)) Or CC_IsAwning(SourceCommon.Windows(0)) Or CC_IsFrenchCasement(SourceCommon.Windows(0)) Or CC_IsCasementAwningPicture(SourceCommon.Windows(0)) Or CC_IsCasementAwningTransom(SourceCommon.Windows(0)) Or CC_IsCasementBay(SourceCommon.Windows(0)) Or CC_IsCasementBow(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    nUnitLT = GetLeadTimeValue("Bradedor - Casement Base Lead Time", "Bradedor - Casement", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                Else
                    nUnitLT = GetLeadTimeValue("Bradedor - Casement Subassembly Base Lead Time", "Bradedor - Casement Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                End If
            ElseIf CC_IsDoubleHung(SourceCommon.Windows(0)) Or CC_IsSingleHung(SourceCommon.Windows(0)) Or CC_IsDoubleSingleHungStudio(SourceCommon.Windows(0)) Or CC_IsDoubleSingleHungTransom(SourceCommon.Windows(0)) Or CC_IsDoubleHungBay(SourceCommon.Windows(0)) Or CC_IsSingleHungBay(SourceCommon.Windows(0)) Or CC_IsDoubleSlider(SourceCommon.Windows(0)) Or CC_IsTripleSlider(SourceCommon.Windows(0)) Or CC_IsPocketWindow(SourceCommon.Windows(0)) Or CC_IsSashKit(SourceCommon.Windows(0)) Then
                If unitLevel = "Complete Unit" Then
                    ' A model containing Old World Classic anywhere in its back-end value uses the
                    ' Old World Classic keys instead of the double-hung keys.
                    If Not model.Contains("Old World Classic") Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Double Hung Base Lead Time", "Bradedor - Double Hung", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Else
                        nUnitLT = GetLeadTimeValue("Bradedor - Old World Classic Base Lead Time", "Bradedor - Old World Classic", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    End If
                Else
                    If Not model.Contains("Old World Classic") Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Double Hung Subassembly Base Lead Time", "Bradedor - Double Hung Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Else
                        nUnitLT = GetLeadTimeValue("Bradedor - Old World Classic Subassembly Lead Time", "Bradedor - Old World Classic Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    End If
                End If
            Else

                ' The K-door path covers new K-door panels, and swinging-door transoms whose
                ' Transom for Which Door answer is For Fiberglass Door. Both start from the K-door
                ' base key.
                Dim isKdoor As Boolean = CC_IsNewKDoorPanels(SourceCommon.Windows(0))
                Dim isTransom As Boolean = CC_IsSwingingDoorTransom(SourceCommon.Windows(0))
                Dim transomPanelType As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "Transom for Which Door")
                If isKdoor Or (isTransom And transomPanelType = "For Fiberglass Door") Then
                    nUnitLT = GetLeadTimeValue("Bradedor - K-Door Base Lead Time", "Bradedor - K-Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Leadtime = nUnitLT
                    ' Every window of the common is checked, and nUnitLT is overwritten for each
                    ' K-door window, so the last such window decides the value. The unit level
                    ' comes from the first window's sType, not the current window's.
                    For i As Integer = 0 To SourceCommon.Windows.Count - 1
                        Dim nSMProductType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Sash Material")
                        Dim sSMPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Panel Type")
                        Dim sSMPanelGrain = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Panel Grain")
                        Dim sSMPanelWithGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Panel with Glass")
                        Dim sSMPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Panel Style")
                        Dim sSMNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Nominal Size", False)
                        Dim sSMGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Glass", "Glass Size")
                        Dim sSMHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Hardware-Accessories", "Door Hardware")
                        Dim sOutsideColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Sash Finish")
                        Dim sInsideColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Interior Sash Finish")

                        Dim drSeq As DataRow = Nothing
                        Dim dtSeq As DataTable = Nothing
                        Dim nSize = ""
                        Dim nHt = ""
                        Dim nHgt = ""
                        Dim sCallHt = ""
                        Dim bIsHardware As Boolean = True
                        If CC_IsNewKDoorPanels(SourceCommon.Windows(i)) Then
                            If sType = "Complete Unit" Or sType = "Sash Only" Then
                                If Not sSMNominalSize.Contains("2-10") Then
                                    ' The nominal size is cut into a width part and a height part.
                                    ' For a value shaped like "3-0 6-8", nSize is "3-0" and nHt is
                                    ' "6-8"; when "2-10" is present, the height is read one
                                    ' character later. Values shorter than seven characters make
                                    ' Substring throw.
                                    nSize = sSMNominalSize.Substring(0, sSMNominalSize.Length - 4)
                                    nHt = sSMNominalSize.Substring(4, 3)
                                Else
                                    nSize = sSMNominalSize.Substring(0, sSMNominalSize.Length - 4)
                                    nHt = sSMNominalSize.Substring(5, 3)
                                End If
                                ' sCallHt stays empty unless the Call Height dimension has an
                                ' answer; only Custom changes the result below.
                                If SourceCommon.Windows(i).Dimensions("Call Height") IsNot Nothing Then
                                    If SourceCommon.Windows(i).Dimensions("Call Height").CurrentAnswer IsNot Nothing Then
                                        sCallHt = SourceCommon.Windows(i).Dimensions("Call Height").CurrentAnswer.DisplayName
                                    End If
                                End If

                                ' Each condition is a LIKE match with doubled single quotes. Attr1
                                ' pairs sash material and grain, Attr2 pairs panel type and width,
                                ' Attr3 pairs glass option, glass size and height, and AttrValue
                                ' must contain the panel style, all within GroupID 359.
                                Dim msSQL As String = "SELECT AttrValue FROM Attributes WHERE "
                                msSQL = msSQL & "Attr1 like '%" & If(nSMProductType, "").Replace("'", "''") & "::" & If(sSMPanelGrain, "").Replace("'", "''") & "%'"
                                msSQL = msSQL & " AND Attr2 like '%" & If(sSMPanelType, "").Replace("'", "''") & "::" & If(nSize, "").Replace("'", "''") & "%'"
                                msSQL = msSQL & " AND Attr3 like '%" & If(sSMPanelWithGlass, "").Replace("'", "''") & "::" & If(sSMGlassSize, "").Replace("'", "''") & "%::" & If(nHt, "").Replace("'", "''") & "%'"
                                msSQL = msSQL & " AND AttrValue like '%" & If(sSMPanelStyle, "").Replace("'", "''") & "%'"
                                msSQL = msSQL & " AND GroupID = 359"
                                Dim kBldgLeadTimes As String = ""
                                FillAttributeDataset(msSQL, dtSeq)
                                ' When several rows match, the last row's AttrValue is kept. With
                                ' no rows, the value stays empty.
                                For Each drSeq In dtSeq.Rows
                                    kBldgLeadTimes = drSeq("AttrValue").ToString
                                Next
                                ' The kept value is split on "::". The fourth field becomes tHgt
                                ' and a fifth field of "No" clears bIsHardware. An empty value
                                ' gives one element, so tHgt stays "0".
                                Dim lKBldgLeadTimes() As String = Split(nHgt, "::")
                                lKBldgLeadTimes = Split(kBldgLeadTimes, "::")

                                Dim tHgt As String = "0"
                                If UBound(lKBldgLeadTimes) >= 3 Then
                                    tHgt = lKBldgLeadTimes(3)
                                End If

                                If UBound(lKBldgLeadTimes) >= 4 Then
                                    If lKBldgLeadTimes(4) = "No" Then
                                        bIsHardware = False
                                    End If
                                End If

                                ' Multi-Point or Single Point door hardware on a row marked No
                                ' moves a "3" tier up to "20".
                                If (sSMHardware.Contains("Multi-Point") Or sSMHardware.Contains("Single Point")) And bIsHardware = False Then
                                    If tHgt = "3" Then
                                        tHgt = "20"
                                    End If
                                End If
                                ' The vendor-quote days come from the first window's Unit group
                                ' and count only while that question is visible; otherwise nChgSty
                                ' stays 0.
                                Dim nChgSty As Integer = 0
                                Dim gpWinUnit As QuestionGroup = SourceCommon.Windows(0).QuestionGroups("Unit")
                                If Not gpWinUnit Is Nothing Then
                                    Dim qCDLT = gpWinUnit.Questions("Custom Pnl Style Milenix Vendor Quote LeadTime Days")
                                    If Not qCDLT Is Nothing Then
                                        If qCDLT.Visible Then
                                            nChgSty = CInt(qCDLT.CurrentFloatValue)
                                        End If
                                    End If
                                End If

                                ' A custom panel style with vendor days adds those days to the
                                ' custom-style code value and records the sum. Without vendor
                                ' days, the tier is forced to "20".
                                If sSMPanelStyle.Contains("Custom") Then
                                    If nChgSty > CDbl("0") Then
                                        nUnitLT = GetLeadTimeValue(nChgSty + DataAccess.GetLeadTimeCodeValue("Bradedor - Custom Pnl Style"), "Custom Pnl Style", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                    Else
                                        tHgt = "20"
                                    End If
                                End If
                                ' A stained exterior or interior finish moves "3" to "10" and "20"
                                ' to "27"; other tiers are unchanged.
                                If sOutsideColor = "Stained" Or sInsideColor = "Stained" Then
                                    If tHgt = "3" Then
                                        tHgt = "10"
                                    ElseIf tHgt = "20" Then
                                        tHgt = "27"
                                    End If
                                End If

                                ' A custom call height moves only an unchanged "3" tier to "4",
                                ' which matches none of the cutoffs below.
                                If sCallHt = "Custom" And tHgt = "3" Then
                                    tHgt = "4"
                                End If

                                ' Each tier replaces nUnitLT with its cutoff code value only while
                                ' nUnitLT is below 21, 36 or 56. For example, a K-door base of 14
                                ' at tier "10" takes cutoff A, but 40 days from custom-style
                                ' vendor days at tier "20" stays 40.
                                If tHgt = "10" And nUnitLT < 21 Then
                                    nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Milenix Vendor LeadTime Cutoff A"), "Milenix Vendor LeadTime", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                ElseIf tHgt = "20" And nUnitLT < 36 Then
                                    nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Milenix Vendor LeadTime Cutoff B"), "Milenix Vendor LeadTime", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                ElseIf tHgt = "27" And nUnitLT < 56 Then
                                    nUnitLT = GetLeadTimeValue(DataAccess.GetLeadTimeCodeValue("Bradedor - Milenix Vendor LeadTime Cutoff C"), "Milenix Vendor LeadTime", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                End If
                            Else
                                ' K-door levels other than Complete Unit and Sash Only use the
                                ' K-door subassembly key.
                                nUnitLT = GetLeadTimeValue("Bradedor - K-Door Subassembly Base Lead Time", "Bradedor - K-Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                            End If
                        End If
                    Next
                ElseIf CC_IsExteriorDoor(SourceCommon.Windows(0)) Or CC_IsSwingingDoorTransom(SourceCommon.Windows(0)) Then
                    ' CC_IsCGImyQ units use the pet portal keys, but they are recorded under the
                    ' same exterior-door labels as other doors.
                    If Not CC_IsCGImyQ(SourceCommon.Windows(0)) Then
                        If unitLevel = "Complete Unit" Then
                            nUnitLT = GetLeadTimeValue("Bradedor - Exterior Door Base Lead Time", "Bradedor - Exterior Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                        Else
                            nUnitLT = GetLeadTimeValue("Bradedor - Exterior Door Subassembly Base Lead Time", "Bradedor - Exterior Door Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                        End If
                    Else
                        If unitLevel = "Complete Unit" Then
                            nUnitLT = GetLeadTimeValue("Bradedor - Pet Portal Base Lead Time", "Bradedor - Exterior Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                        Else
                            nUnitLT = GetLeadTimeValue("Bradedor - Pet Portal Subassembly Base Lead Time", "Bradedor - Exterior Door Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                        End If
                        Dim sspecOutsideColor As String = ""
                        Dim sspecInsideColor As String = ""
                        sspecOutsideColor = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Sash", "Exterior").DW_Color.ToUpper
                        sspecInsideColor = CSSharedFunctions.GetSpeciesFinishColorDescription(SourceCommon.Windows(0), "Sash", "Interior").DW_Color.ToUpper

                        ' Both colors are upper-cased before comparison. Unless both sides are
                        ' Ultra Pure White, the custom-color value is added onto the base with +=,
                        ' not compared, so 20 plus 10 gives 30.
                        If Not (sspecOutsideColor = "ULTRA PURE WHITE" And sspecInsideColor = "ULTRA PURE WHITE") Then

                            nUnitLT += GetLeadTimeValue("Bradedor - Pet Portal - Custom Color", "Bradedor - Exterior Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)

                        End If
                    End If

                ElseIf CC_IsPivotDoor(SourceCommon.Windows(0)) Then
                    If unitLevel = "Complete Unit" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Pivot Door Base Lead Time", "Bradedor - Pivot Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    Else
                        nUnitLT = GetLeadTimeValue("Bradedor - Pivot Door Subassembly Base Lead Time", "Bradedor - Pivot Door Subassembly", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    End If
                ElseIf CC_IsCustomUnit(SourceCommon.Windows(0)) Then
                    Dim sCustomProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Item Information", "Product")
                    ' Custom units map the Item Information Product answer to an existing family
                    ' key; any other product leaves nUnitLT at 0.
                    If sCustomProduct = "Folding Window" Or sCustomProduct = "Folding Door" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Folding Door/Window Base Lead Time", "Bradedor - Folding Door/Window", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf sCustomProduct = "Sliding Door" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Sliding Door Base Lead Time", "Bradedor - Sliding Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf sCustomProduct = "Multi-Slide Door" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - MultiSlide Base Lead Time", "Bradedor - MultiSlide", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf sCustomProduct = "VistaLuxe" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - VistaLuxe Base Lead Time", "Bradedor - VistaLuxe", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    ElseIf sCustomProduct = "K-Door" Then
                        nUnitLT = GetLeadTimeValue("Bradedor - K-Door Base Lead Time", "Bradedor - K-Door", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                    End If
                End If
            End If

            ' The family value seeds the running maximum before the option surcharges are compared
            ' against it.
            If nUnitLT > nSubLT Then
                nSubLT = nUnitLT
            End If

            ' Option surcharges apply only to the families listed here and stand-alone glass. Each
            ' surcharge replaces nSubLT only when larger, so surcharges never add up: a base of 25
            ' with a 35-day color surcharge and a 40-day vendor quote gives 40.
            If CC_IsUltra(SourceCommon.Windows(0)) Or CC_IsHeritage(SourceCommon.Windows(0)) Or CC_IsClassic(SourceCommon.Windows(0)) Or CC_IsVistaLuxe(SourceCommon.Windows(0)) _
                Or CC_IsStandAloneComponentPartsGlass(SourceCommon.Windows(0)) Then
                For i As Integer = 0 To SourceCommon.Windows.count - 1
                    Dim nFBHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Hardware-Accessories", "Screen")
                    Dim nFinExtFC = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Frame Finish")
                    Dim nFinExtSC = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Sash Finish")
                    Dim sFinExtCC = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Casing/Accessories Color")
                    Dim sFinExtFC = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Frame Color")
                    Dim sFinExtSC = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Sash Color")
                    Dim sFinColorE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Exterior Color")
                    Dim sFinScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "Screen Color")
                    Dim sFinFscUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Species-Finish-Color", "FSC Unit")
                    ' The two hardware checks are made per window, each recording its own Group
                    ' entry and raising nSubLT when its value is larger.
                    Dim isBaldwinHW As String = CC_IsBaldwin(SourceCommon.Windows(i))
                    If isBaldwinHW Then

                        nUnitLT = GetLeadTimeValue("Bradedor - Baldwin Hardware Lead Time", "Baldwin Hardware", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    Dim isANHardware As String = CC_IsAshleyNorton(SourceCommon.Windows(i))
                    If isANHardware Then

                        nUnitLT = GetLeadTimeValue("Bradedor - Ashley Norton Hardware Lead Time", "Ashley Norton Hardware", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If

                    End If

                    Dim bIsPDL_Int As Boolean = CC_PurchasedInteriorPDL(SourceCommon.Windows(i))
                    Dim bIsPDL_Ext As Boolean = CC_PurchasedExteriorPDL(SourceCommon.Windows(i))
                    Dim bIsPDL_Grl As Boolean = CC_PurchasedGrille(SourceCommon.Windows(i))

                    ' A purchased interior PDL, exterior PDL or grille on any window brings in the
                    ' same grille lead time once per such window.
                    If bIsPDL_Int Or bIsPDL_Ext Or bIsPDL_Grl Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Frontline Grille Lead Time", "Frontline Grille", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    ' Retractable screens add their lead time only when DivideFGC is False, so
                    ' screen-only and component-part items skip it.
                    If (nFBHardware = "Retractable Screen" Or nFBHardware = "Pleasted Retractable Screen") And Not DivideFGC Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Retractable Screen Lead Time", "Retractable Screen", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    ' Mica is found by substring in the finish and color answers, so any answer
                    ' containing Mica triggers it. The anodize and custom-color checks below work
                    ' the same way on their own answer sets.
                    If nFinExtFC.Contains("Mica") Or nFinExtSC.Contains("Mica") Or sFinExtCC.Contains("Mica") Or sFinExtFC.Contains("Mica") Or sFinScreen.Contains("Mica") Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Mica Base Lead Time", "Mica", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    If nFinExtFC.Contains("Anodize") Or nFinExtSC.Contains("Anodize") Or sFinScreen.Contains("Anodize") Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Anodize Base Lead Time", "Anodize", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    If sFinExtFC.Contains("Custom") Or sFinExtSC.Contains("Custom") Or sFinExtCC.Contains("Custom") Or sFinColorE.Contains("Custom") Or sFinScreen.Contains("Custom") Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Custom_Special Color Base Lead Time", "Custom_Special Color", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If

                    ' The FSC surcharge applies for any non-empty FSC Unit answer other than No.
                    If sFinFscUnit <> "No" And sFinFscUnit <> "" Then

                        nUnitLT = GetLeadTimeValue("Bradedor - FSC Base Lead Time", "FSC", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If

                    End If


                    ' The custom exterior color vendor days count only while visible. They replace
                    ' nUnitLT only when larger than the last candidate, then feed the running
                    ' maximum like the other surcharges.
                    Dim gpWCustomColor = SourceCommon.Windows(i).QuestionGroups("Species-Finish-Color")
                    Dim nChgClr As Integer
                    If Not gpWCustomColor Is Nothing Then
                        Dim qCDLT = gpWCustomColor.Questions("Custom Exterior Color Vendor Quote LeadTime Days")
                        If Not qCDLT Is Nothing Then
                            If qCDLT.Visible Then
                                nChgClr = CInt(qCDLT.CurrentFloatValue)
                            End If
                        End If
                        If nChgClr > nUnitLT Then
                            nUnitLT = GetLeadTimeValue(nChgClr, "Custom Exterior Color", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                        End If

                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If

                    End If

                    ' The radius test reads the first window on every pass, so for a radius-head
                    ' common it records the radius entry once per window.
                    If CC_IsRadiusHead(SourceCommon.Windows(0)) Then
                        nUnitLT = GetLeadTimeValue("Bradedor - Radius Lead Time", "Radius", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)

                        If nUnitLT > nSubLT Then
                            nSubLT = nUnitLT
                        End If
                    End If


                    ' Glass surcharges are skipped for items that set DivideFGC. Otherwise each
                    ' Glass subunit can raise the maximum for laminated, spandrel, art glass or
                    ' vendor quote days.
                    If Not DivideFGC Then
                        For Each subU As AWindow In SourceCommon.Windows(i).SubUnits
                            If subU.SubUnitType = SubUnitTypes.Glass Then
                                Dim glProductType = CSSharedFunctions.GetQuestionCurrentBackEndValue(subU, "Glass", "Glass Type")
                                Dim glassOpOb = CSSharedFunctions.GetQuestionCurrentBackEndValue(subU, "Glass", "Obscure / Opaque Glass")
                                If glProductType.Contains("Lami") Then
                                    nUnitLT = GetLeadTimeValue("Bradedor - Lami Glass Base Lead Time", "Lami Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                    If nUnitLT > nSubLT Then
                                        nSubLT = nUnitLT
                                    End If
                                End If
                                If glassOpOb.Contains("Spandrel") Then
                                    nUnitLT = GetLeadTimeValue("Bradedor - Spandrel Glass Base Lead Time", "Spandrel Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                    If nUnitLT > nSubLT Then
                                        nSubLT = nUnitLT
                                    End If
                                End If
                                If glProductType.Contains("Art") Then
                                    nUnitLT = GetLeadTimeValue("Bradedor - Art Glass Base Lead Time", "Art Glass", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                    If nUnitLT > nSubLT Then
                                        nSubLT = nUnitLT
                                    End If
                                End If

                                ' Vendor quote days count only while visible and are recorded only
                                ' when above the last candidate value.
                                Dim nGlassDelay As Integer = 0
                                Dim gpGlass = subU.QuestionGroups("Glass")
                                If Not gpGlass Is Nothing Then
                                    Dim qKLT = gpGlass.Questions("Milenix Vendor Quote Lead Time (Days)")
                                    If Not qKLT Is Nothing Then
                                        If qKLT.Visible Then
                                            nGlassDelay = CInt(qKLT.CurrentFloatValue)
                                        End If
                                    End If

                                    If nGlassDelay > nUnitLT Then
                                        nUnitLT = GetLeadTimeValue(nGlassDelay, "Vendor Lead Time", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                                    End If

                                    'finally set the final NSubLT
                                    If nUnitLT > nSubLT Then
                                        nSubLT = nUnitLT
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                ' Mulls come from the first window's sub-mull group. Each mull whose selected
                ' option is Steel Stiffener and that has an answer records the stiffener lead
                ' time.
                Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceCommon.Windows(0))
                For Each mll As Mull In smg.Mulls
                    If mll.SelectedMullOption IsNot Nothing AndAlso mll.SelectedMullOption.BackendName = "Steel Stiffener" Then
                        If mll.CurrentAnswer IsNot Nothing AndAlso mll.SelectedMullOption.BackendName = "Steel Stiffener" Then

                            nUnitLT = GetLeadTimeValue("Bradedor - Steel Stiffener Base Lead Time", "Steel Stiffener", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                            If nUnitLT > nSubLT Then
                                nSubLT = nUnitLT
                            End If
                        End If
                    End If
                Next

            End If
            ' The branch result overwrites both unit fields and Leadtime, so the K-door assignment
            ' and every candidate value matter only through nSubLT.
            SourceCommon.Windows(0).LeadTime = nSubLT
            SourceCommon.Windows(0).PurchasingLeadTime = nSubLT

            Leadtime = nSubLT
        End If

        ' Windows are checked in order, and the first display, corner or tabletop-display window
        ' without a chosen stock part number triggers the display addition.
        For y As Integer = 0 To SourceCommon.Windows.Count - 1

            Dim IsDisplayUnit As Boolean = CC_IsDisplayUnit(SourceCommon.Windows(y))
            Dim IsCornerSection As Boolean = CC_IsCornerSection(SourceCommon.Windows(y))
            Dim IsCommonTabletopDisplayFromProductTree As Boolean = CC_IsTabletopDisplayFromProductTree(SourceCommon.Windows(y))
            Dim sStockDisplayPartNumber As String = ""
            'if the common is a stock display
            If Not SourceCommon.Windows(y).ParentWrapping Is Nothing Then
                Dim gpDispStockPartNumber As QuestionGroup = SourceCommon.Windows(y).ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                If Not gpDispStockPartNumber Is Nothing Then
                    Dim qDispStockPartNumber As Question = gpDispStockPartNumber.Questions("Stock Display Part Number")
                    If Not qDispStockPartNumber Is Nothing AndAlso qDispStockPartNumber.Visible AndAlso Not qDispStockPartNumber.CurrentStringValue Is Nothing Then
                        sStockDisplayPartNumber = qDispStockPartNumber.CurrentStringValue

                    End If
                End If
            End If
            'Check if we have a sale wrapping created to see if a stock display part number was chosen


            If (IsDisplayUnit Or IsCornerSection Or IsCommonTabletopDisplayFromProductTree) And (sStockDisplayPartNumber = "" Or sStockDisplayPartNumber = "None - Special Order") Then

                ' The display days are added to the first window's fields and to Leadtime,
                ' whichever window matched. With a Leadtime of 30 and 12 display days, the result
                ' is 42.
                Dim nDispLT As Integer = GetLeadTimeValue("Bradedor - Displays", "Bradedor - Displays", CommonConstants.MilenixLeadTimeTypes.Unit, dLeadTimes)
                SourceCommon.Windows(0).LeadTime += nDispLT
                SourceCommon.Windows(0).PurchasingLeadTime += nDispLT
                Leadtime = Leadtime + nDispLT
                ' The running total after the display days is recorded as a Group entry; its
                ' return value is not used.
                GetLeadTimeValue(Leadtime, "Bradedor - Displays", CommonConstants.MilenixLeadTimeTypes.Group, dLeadTimes)
                ' Leaving the loop here keeps the display days from being added more than once.
                Exit For

            End If
        Next y


        'Rush may only come in from the sales wrapping stage now.
        Dim RushItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Miscellaneous", "Request Rush for this Item")

        ' A rush request on the parent wrapping's Miscellaneous group discards everything computed
        ' so far, display days included, and sets Leadtime to 2.
        If RushItem = "Yes" Then
            ' The return still adds iFC times 5 after this, so a rushed item with an iFC of 3
            ' returns 17. CType from Single rounds halves to even, so a Leadtime of 15 with an iFC
            ' of 2.5 gives 27.5 and returns 28.
            Leadtime = 2
        End If

        'set the group lead time
        Return CType(Leadtime + (iFC * 5), Integer)

    End Function

#End Region

End Class

#End Region
