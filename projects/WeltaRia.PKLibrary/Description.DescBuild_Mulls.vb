' Builds the "Mulls" description group for a job description by choosing which mulls to describe,
' turning each into one text entry and appending the group to the caller's list. Mulls come from
' the source's own mull list when at least one of its windows passes the attribute lookup. When
' the source has no windows, they come instead from the sub-mull group of a linked window,
' filtered by the additional line-item mull list or by mull type. A steel knee-wall lookup, built
' once from the window's sub-mull group, feeds a length note. Each entry gathers type, corner or
' option details, lengths, casing and kit pieces in that order, and the finished group goes
' through duplicate removal and then formatting.
Imports WeltaRia.Common
Imports TormeVex
Imports ZALDETIA.PKLibrary
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.DataAccessLayer
Imports ZALDETIA.CommonLogger
Imports ZALDETIA.Interface

Partial Public Class Description
    Inherits NonCS_Description


    ''' <summary>
    ''' oLinkedWindow matters only when SourceCommon has no windows. DescriptionClass is passed
    ''' through to the duplicate-removal and formatting helpers, and DescGroupList receives the
    ''' finished group.
    ''' </summary>
    Private Sub DescBuild_Mulls(SourceCommon As WeltaRia.VSACommon, oLinkedWindow As AWindow, DescriptionClass As clsDescription, DescGroupList As List(Of clsDescriptionGroup))
        ' Declared As Object, so the property assignments below are bound at run time rather than
        ' checked against clsDescriptionGroup at compile time.
        Dim MullGroup As Object = New clsDescriptionGroup(SourceCommon)

        MullGroup.AddToLineItemShortDescription = True
        MullGroup.FormattedGroupDescription = "Mulls"

        MullGroup.HeaderBackEndName = "Mulls"
        MullGroup.HeaderDisplayName = "Mulls"
        MullGroup.LocationPrefix = "Mull"

        MullGroup.Order = 30

        MullGroup.RemoveDuplicates = True
        MullGroup.ShowHeaderName = True
        MullGroup.ShowLocationPrefix = True

        MullGroup.ShowPrefixOnSingleEntry = True

        ' BEGIN GET MULL LIST TO CALCULATE DESC FROM
        Dim MullsToDescribe As New MullList()

        ' Stays empty unless some chosen mull has the "Steel Stiffener" option, in which case the
        ' loop further down replaces it with the helper's result.
        Dim MullKneeWallInfoLookup As New Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo)()

        ' Filled only when the source has no windows; later it both filters linked mulls and
        ' decides whether the field-mull blanking near the end applies.
        Dim AdditionalLineItemMulls As MullList = Nothing

        ' to support new Grilles-type AI approach
        If SourceCommon.Windows.Count = 0 Then
            ' There are no windows in the cart yet, so load standard mulls to support additional lineitem.
            AdditionalLineItemMulls = DescBuild_ReturnAdditionalLineItem_LinkedMulls(SourceCommon)
        End If

        Dim WindowMullGroup As MullHelpers.SubMullGroup = Nothing

        ' The source's first window takes priority, so the linked window is used only for a source
        ' with no windows.
        If SourceCommon.Windows.Count > 0 Then
            ' to support new Grilles-type AI approach
            WindowMullGroup = MullHelpers.GetSMGFromWindow(SourceCommon.Windows(0))
        ElseIf oLinkedWindow IsNot Nothing Then
            ' to support linking mulls that don't exist in parent directly from mull kit AI.
            WindowMullGroup = MullHelpers.GetSMGFromWindow(oLinkedWindow)
        End If

        If SourceCommon.Mulls.Count > 0 Then
            ' using standard windows will prevent the need to add an AdditionalLineItem
            ' Otherwise, it will duplicate the effect of some windows that are only sources for mulls
            Dim numstdwindows As Integer = 0
            ' Counts windows whose unit-type attribute lookup returns the string "True"; any other
            ' result, including an empty one, does not count.
            For Each w As AWindow In SourceCommon.Windows
                If DescBuild_ReturnUnitType_AttrLookup(w, "DescBuild_Mulls") = "True" Then
                    numstdwindows += 1
                End If
            Next

            ' With mulls but no qualifying window, MullsToDescribe stays empty and the group is
            ' still added, just with no entries.
            If numstdwindows > 0 Then
                For Each m As Mull In SourceCommon.Mulls
                    MullsToDescribe.Add(m)
                Next
            End If
        ElseIf (SourceCommon.Windows.Count = 0) AndAlso (oLinkedWindow IsNot Nothing) Then
            ' Reached only when the source has neither mulls nor windows, so the linked window's
            ' sub-mull group is the only mull source.
            If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_Mulls", SourceCommon.ProductCode) = "True" Then
                If (WindowMullGroup IsNot Nothing) AndAlso (WindowMullGroup.Mulls.Count > 0) Then
                    For Each m As Mull In WindowMullGroup.Mulls
                        ' A non-empty additional line-item list acts as a whitelist. Otherwise
                        ' visual mulls are always dropped, and factory mulls are dropped when the
                        ' product code starts with "Field Mull".
                        If AdditionalLineItemMulls IsNot Nothing AndAlso AdditionalLineItemMulls.Count > 0 Then
                            If AdditionalLineItemMulls.Contains(m) Then
                                MullsToDescribe.Add(m)
                            End If
                        Else
                            ' exclude factory and field mulls in GrilleAdd lineitem
                            Dim VisualMull As Boolean = (m.MullType = MullTypes.Visual)
                            Dim FactoryFieldMullInGrilles As Boolean =
                                ((m.MullType = MullTypes.Factory) AndAlso
                                SourceCommon.ProductCode.StartsWith("Field Mull"))

                            If Not VisualMull AndAlso Not FactoryFieldMullInGrilles Then
                                MullsToDescribe.Add(m)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' One knee-wall lookup serves every mull, so the loop stops at the first steel-stiffener
        ' mull instead of rebuilding the dictionary per mull.
        For Each oMull As Mull In MullsToDescribe
            If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName = "Steel Stiffener" Then
                MullKneeWallInfoLookup = CSSharedFunctions.GetSteelKneeWallMullInfo(WindowMullGroup)
                Exit For
            End If
        Next

        For n As Integer = 0 To MullsToDescribe.Count - 1
            Dim strMuntin As String = ""

            ' A mull type outside these four starts its entry as an empty string, and later pieces
            ' are appended with a leading space.
            Select Case MullsToDescribe(n).MullType
                Case MullTypes.Factory
                    strMuntin &= "Factory"
                Case MullTypes.Field
                    strMuntin &= "Field"
                Case MullTypes.Visual
                    strMuntin &= "Visual"
                Case MullTypes.Common
                    strMuntin &= "Common"
            End Select

            ' code for custom corners.
            Dim CustomCornerMull As Boolean = False
            ' Set under exactly the same test as CustomCornerMull, so every corner option both
            ' replaces the option and muntin text and suppresses the length suffix in step (D).
            Dim CustomCornerHideCustomAngle As Boolean = False

            If MullsToDescribe(n).MullType <> MullTypes.Visual AndAlso MullsToDescribe(n).SelectedMullOption IsNot Nothing Then
                If MullsToDescribe(n).SelectedMullOption.BackendName.Contains("Corner") Then
                    CustomCornerMull = True

                    If MullsToDescribe(n).SelectedMullOption.BackendName.Contains("Corner") Then
                        CustomCornerHideCustomAngle = True
                    End If

                    ' Only the first left window with the corner configuration is read. Its parent
                    ' windowset supplies unit type, angle and connection type, each added only if
                    ' the dimension exists, is visible and has an answer.
                    For Each wtemp As AWindow In MullsToDescribe(n).LeftWindows
                        ' For corner mulls, it suffices to access the corner dimensions from the left corner window of the mull itself.
                        If wtemp.ProductConfiguration = ProductConfigurations.Corner Then
                            ' First, get corner unit type.
                            Dim CornerTypeDim As Dimension = wtemp.ParentWindowset.Dimensions("Corner Unit Type")

                            If CornerTypeDim IsNot Nothing AndAlso CornerTypeDim.Visible Then
                                If CornerTypeDim.CurrentAnswer IsNot Nothing Then
                                    strMuntin &= " " & CornerTypeDim.CurrentAnswerBackendName
                                End If
                            End If

                            ' Second, get corner angle.
                            Dim CornerAngleDim As Dimension = wtemp.ParentWindowset.Dimensions("Corner Angle")

                            If CornerAngleDim IsNot Nothing AndAlso CornerAngleDim.CurrentAnswer IsNot Nothing AndAlso CornerAngleDim.Visible Then
                                ' A "Custom" angle shows the separate custom-angle value, and only
                                ' when that dimension is visible; any other answer shows the angle
                                ' dimension's own value.
                                If CornerAngleDim.CurrentAnswerBackendName = "Custom" Then
                                    Dim CustomCornerAngleDim As Dimension = wtemp.ParentWindowset.Dimensions("Custom Corner Angle")

                                    ' Finally, if custom corners supported in future, get angle if custom.
                                    If CustomCornerAngleDim IsNot Nothing AndAlso CustomCornerAngleDim.Visible Then
                                        strMuntin &= " " & CStr(CustomCornerAngleDim.Value)
                                    End If
                                Else
                                    strMuntin &= " " & CStr(CornerAngleDim.Value)
                                End If
                            End If

                            Dim CornerConnectionTypeDim As Dimension = wtemp.ParentWindowset.Dimensions("Corner Connection Type")

                            If CornerConnectionTypeDim IsNot Nothing AndAlso CornerConnectionTypeDim.Visible Then
                                If CornerConnectionTypeDim.CurrentAnswer IsNot Nothing Then
                                    strMuntin &= " " & CornerConnectionTypeDim.CurrentAnswer.DisplayName
                                End If
                            End If

                            Exit For
                        End If
                    Next
                End If
            End If

            ' (C) IF MULL IS MU, APPEND FULL MULL TYPE ON
            If Not CustomCornerMull AndAlso MullsToDescribe(n).MullType <> MullTypes.Visual Then
                If MullsToDescribe(n).SelectedMullOption IsNot Nothing Then
                    ' Replace starting at position 1 removes every " Mull", so "Standard Mull"
                    ' becomes "Standard". That word is skipped when the mull's current answer
                    ' display name already contains it, which avoids repeating it.
                    Dim MullType As String = Replace(MullsToDescribe(n).SelectedMullOption.DisplayName, " Mull", "", 1)
                    Dim isMullTypeSameAsMullCategory As Boolean = False

                    If MullsToDescribe(n).CurrentAnswer IsNot Nothing AndAlso MullsToDescribe(n).CurrentAnswer.DisplayName.Contains(MullType) Then
                        isMullTypeSameAsMullCategory = True
                    End If

                    If Not isMullTypeSameAsMullCategory Then
                        strMuntin &= " " & MullType
                    End If

                End If
            End If

            ' (D) Build muntin type.
            If Not CustomCornerMull AndAlso MullsToDescribe(n).CurrentAnswer IsNot Nothing Then
                ' A "Custom" answer adds its size, taken from Height for vertical mulls and Width
                ' for horizontal ones. Step (D) below uses the opposite dimension as the length.
                If MullsToDescribe(n).CurrentAnswer.ToString = "Custom" Then
                    If MullsToDescribe(n).MullOrientation = MullOrientations.Vertical Then
                        ' Rounds to the nearest 1/64 before conversion to a fraction: 35.51 × 64 =
                        ' 2272.64, which rounds to 2273, giving 35.515625.
                        Dim mullStr As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(MullsToDescribe(n).Height), 0.015625, GeneralMath.RoundDirection.Nearest))
                        strMuntin &= " " & MullsToDescribe(n).CurrentAnswer.DisplayName.ToString & " " & mullStr & """"
                    ElseIf MullsToDescribe(n).MullOrientation = MullOrientations.Horizontal Then
                        Dim mullStr As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(MullsToDescribe(n).Width), 0.015625, GeneralMath.RoundDirection.Nearest))
                        strMuntin &= " " & MullsToDescribe(n).CurrentAnswer.DisplayName.ToString & " " & mullStr & """"
                    End If
                Else
                    strMuntin &= " " & MullsToDescribe(n).CurrentAnswer.DisplayName.ToString
                End If
            End If

            ' (D) IF CORNER MULL, STOP HERE - ALL REMAINING IS NOT NEEDED. ALSO ADD IN LENGTH IF ORIENTATION DEFINED
            If Not CustomCornerHideCustomAngle Then
                ' Appends a suffix such as ` (35 1/2" length)` for a mull with a defined
                ' orientation. A mull with any other orientation gets no length.
                If MullsToDescribe(n).MullOrientation = MullOrientations.Vertical Then
                    Dim mullStr As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(MullsToDescribe(n).Width), 0.015625, GeneralMath.RoundDirection.Nearest))
                    strMuntin &= " (" & mullStr & """ length)"
                ElseIf MullsToDescribe(n).MullOrientation = MullOrientations.Horizontal Then
                    Dim mullStr As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(MullsToDescribe(n).Height), 0.015625, GeneralMath.RoundDirection.Nearest))
                    strMuntin &= " (" & mullStr & """ length)"
                End If
            End If

            ' (E) IF MULL IS ATTACHED TO KNEEWALL WINDOW, ADD MORE INFO
            If (MullKneeWallInfoLookup IsNot Nothing) AndAlso (MullKneeWallInfoLookup.ContainsKey(MullsToDescribe(n))) Then
                Dim mullStr As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(MullKneeWallInfoLookup(MullsToDescribe(n)).sNominalLength), 0.015625, GeneralMath.RoundDirection.Nearest))
                strMuntin &= " (" & mullStr & """ length with kneewall)"
            End If

            ' (F) IF MULL IS FACTORY/FIELD MULL-TYPE, MU TYPE IS CLEAR UNLESS IT'S INCLUDED IN A KIT. IF INCLUDED, IT'S VERY IMPORTANT TO REFERENCE IT.
            Dim strMullKit As String = ""
            ' The kit answer's backend name is kept only when both the question and its current
            ' answer are visible; otherwise strMullKit stays empty and no kit text is added.
            Dim MullKitQ As ExtensibleMullQuestion = MullsToDescribe(n).QuestionsForSelectedOption("Include Mull Kit For This Mull")

            If MullKitQ IsNot Nothing AndAlso MullKitQ.Visible Then
                If MullKitQ.CurrentAnswer IsNot Nothing AndAlso MullKitQ.CurrentAnswer.Visible Then
                    strMullKit = MullKitQ.CurrentAnswerBackendName
                End If
            End If

            ' to support AI changes
            If strMullKit = "" AndAlso MullsToDescribe(n).MullType = MullTypes.Factory Then
                ' A factory "Standard Mull" with no kit answer drops everything built so far,
                ' though casing text can still be added after this point.
                If MullsToDescribe(n).SelectedMullOption IsNot Nothing Then
                    If MullsToDescribe(n).SelectedMullOption.ToString = "Standard Mull" Then
                        strMuntin = ""
                    End If
                End If
            End If

            Dim MullCasingQ As ExtensibleMullQuestion = MullsToDescribe(n).QuestionsForSelectedOption("Interior Mull Casing")

            If MullCasingQ IsNot Nothing AndAlso MullCasingQ.Visible Then
                If MullCasingQ.CurrentAnswer IsNot Nothing AndAlso MullCasingQ.CurrentAnswer.Visible Then
                    ' A "Standard" casing adds nothing. Any other visible answer is appended after
                    ' a comma separator, unless the entry is still empty, in which case no
                    ' separator is added.
                    If MullCasingQ.CurrentAnswerBackendName <> "Standard" Then
                        If strMuntin <> "" Then strMuntin &= ", "
                        strMuntin &= MullCasingQ.CurrentAnswer.DisplayName & " Interior Mull Casing"
                    End If
                End If
            End If

            ' Example: kit answer "Yes" with steel and hardware "Yes" and covers not "Yes" gives
            ' "Mull Kit with only Steel/Hardware".
            If strMullKit <> "" Then
                Dim initstr As String = "Mull Kit with only "
                Dim KitStr As String = initstr

                ' Starting from "No Mull Kit" makes KitStr differ from initstr. Any selected
                ' pieces then follow a "/", and the "Unknown" fallback below cannot apply.
                If strMullKit = "No" Then
                    KitStr = "No Mull Kit"
                End If

                Dim prevKitLen As Integer = KitStr.Length

                ' SET KIT PIECES HERE
                ' First, if steel stiffener is included, add "Steel"
                Dim SteelStiffQ As ExtensibleMullQuestion = MullsToDescribe(n).QuestionsForSelectedOption("Include Steel Stiffener")

                If SteelStiffQ IsNot Nothing AndAlso SteelStiffQ.Visible Then
                    If SteelStiffQ.CurrentAnswer IsNot Nothing AndAlso SteelStiffQ.CurrentAnswer.Visible Then
                        If SteelStiffQ.CurrentAnswerBackendName = "Yes" Then
                            ' The first piece is appended directly after initstr, and each later
                            ' piece is preceded by "/".
                            If KitStr <> initstr Then KitStr &= "/"
                            KitStr &= "Steel"
                        End If
                    End If
                End If

                Dim SteelStiffHardwareQ As ExtensibleMullQuestion = MullsToDescribe(n).QuestionsForSelectedOption("Include Steel Stiffener Hardware")

                If SteelStiffHardwareQ IsNot Nothing AndAlso SteelStiffHardwareQ.Visible Then
                    If SteelStiffHardwareQ.CurrentAnswer IsNot Nothing AndAlso SteelStiffHardwareQ.CurrentAnswer.Visible Then
                        If SteelStiffHardwareQ.CurrentAnswerBackendName = "Yes" Then
                            If KitStr <> initstr Then KitStr &= "/"
                            KitStr &= "Hardware"
                        End If
                    End If
                End If

                Dim MullCasingCoverQ As ExtensibleMullQuestion = MullsToDescribe(n).QuestionsForSelectedOption("Include Mull Casing/Cover")

                If MullCasingCoverQ IsNot Nothing AndAlso MullCasingCoverQ.Visible Then
                    If MullCasingCoverQ.CurrentAnswer IsNot Nothing AndAlso MullCasingCoverQ.CurrentAnswer.Visible Then
                        If MullCasingCoverQ.CurrentAnswerBackendName = "Yes" Then
                            If KitStr <> initstr Then KitStr &= "/"
                            KitStr &= "Covers"
                        End If
                    End If
                End If

                ' A kit answer other than "No" with no pieces answered "Yes" reads "Mull Kit with
                ' only Unknown".
                If KitStr = initstr Then
                    KitStr &= "Unknown"
                End If

                If strMuntin <> "" Then strMuntin &= ", "
                strMuntin &= KitStr
            End If

            ' to support AI changes
            If SourceCommon.Windows.Count = 0 Then
                ' For a windowless "Field Mull" product with no additional line-item mulls, the
                ' text of any mull that is not a field mull is blanked, but its sub-description is
                ' still added.
                If AdditionalLineItemMulls Is Nothing OrElse AdditionalLineItemMulls.Count <= 0 Then
                    If SourceCommon.ProductCode.StartsWith("Field Mull") AndAlso MullsToDescribe(n).MullType <> MullTypes.Field Then
                        strMuntin = ""
                    End If
                End If
            End If
            ' Placed here to support DescRemoveDupes.
            Dim descsubgroup As Object = New clsSubDescription()
            ' VisualIndicator serves as both ID and Unique_IDs, and these are the keys that
            ' Desc_RemoveDuplicates works from.
            descsubgroup.Desc = strMuntin
            descsubgroup.ID = MullsToDescribe(n).VisualIndicator
            descsubgroup.Unique_IDs = MullsToDescribe(n).VisualIndicator
            MullGroup.SubDescList.add(descsubgroup)
        Next ' close main mull loop

        ' Duplicates are removed before layout formatting, so formatting sees only the surviving
        ' sub-descriptions.
        MullGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, MullGroup)

        ' BEGIN SET LAYOUTS
        MullGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, MullGroup)

        ' Add group to job description
        DescGroupList.Add(MullGroup)
    End Sub


End Class
