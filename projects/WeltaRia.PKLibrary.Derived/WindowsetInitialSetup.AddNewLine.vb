' Builds an extra line item on a window group's common object, then sets its descriptions,
' categories, branch name, special-information tokens, image region and links back to the source
' window and mulls. The line is added either to the group's additional lines (shown) or to the
' parent common's (hidden). Small helpers report whether any window of a mull or sub-mull group
' runs the BOM and look up a question within a group. Overrides make system-type windows break out
' and create only SubSystem subunits and otherwise defer to the base class. After the base load,
' the group's mull groups are recalculated and each distinct parent common has its question
' display names refreshed.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports WeltaRia
Imports WeltaRia.Utilities
Imports WeltaRia.Utilities.Utils
Imports TormeVex.DataAccessObject
Imports TormeVex.FrameworkLicense
Imports ZALDETIA.Interface.ParadigmPlus
Imports ZALDETIA.Constants
Imports ZALDETIA.DataImplementationLayer.DataImplementationLayer
Imports ZALDETIA.Utilities.Utils
Imports TormeVex.DataAccessObject.ComInterop
Imports TormeVex

Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

#Region "Place all the new custom functions in this region."

#Region "Adds a PK Specific Additional line Item"
    ''' <summary>
    ''' Adds a PK Specific Additional line Item with controls over representation 
    ''' </summary>
    Private Sub AddNewLine(ByVal windowgroup As WeltaRia.AWindowGroup, ByVal Window As WeltaRia.AWindow, ByVal MullList As WeltaRia.MullList, _
                           ByVal ProductCode As String, ByVal BothDescriptions As String, ByVal sQuantity As Single, ByVal strFileName As String, ByVal PkLineID As String, _
                           ByVal strCategory2 As String, ByVal strCategoryCode As String, ByVal strShowHide As String, ByVal strCBO As String)

        Dim VSAC As New WeltaRia.VSACommon
        ' Both the group's and the parent common's ID lists are emptied before the new line goes
        ' into one of their AdditionalLines collections further down.
        windowgroup.AdditionalLinesIDs.Clear()
        Window.ParentCommon.AdditionalLinesIDs.Clear()
        ' Every later assignment targets this common object, which ends up in exactly one
        ' AdditionalLines collection depending on the show/hide test.
        VSAC = windowgroup.GetCommonObject
        VSAC.AvailableDiscounts = windowgroup.AvailableDiscounts
        ' The same text fills both the long and the short description.
        VSAC.LongDescription = BothDescriptions
        VSAC.ShortDescription = BothDescriptions
        VSAC.ProductCode = ProductCode
        VSAC.ExtraLineQuantity = sQuantity
        VSAC.PKGeneratedLineID = PkLineID

        'Changed 3/15/09 This was the only way that these items were matching up correctly between CADD and BackOffice
        Dim DUQ As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Window.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
        ' Any answer other than "No", empty or "Display Unit Only" overrides the incoming category
        ' code; for example "Yes" forces "Display Unit", while "Display Unit Only" keeps the
        ' passed code.
        If DUQ <> "No" And DUQ <> "" And DUQ <> "Display Unit Only" Then
            strCategoryCode = "Display Unit"
        End If

        ''Added 3/21/08 for 77845
        VSAC.CategoryCode = strCategoryCode
        ' Collects special-information tokens; they are deduplicated near the end and written both
        ' to Category4 and to the extra fields.
        Dim ConstantSpecialInformation As New List(Of String)
        ''End Added 3/21/08 for 77845

        ''Changed 4/8/09 for 123120 & 123156 if the comment was edited on the unit level let that effect line item
        If Window.ParentCommon.CommentRoomFieldEdited = True OrElse Not (strShowHide = "Show" Or CSSharedFunctions.CC_IsShowAdditionalLineItems(Window)) Then
            ' The parent's comment is copied when it was edited at unit level, or when the line
            ' will be hidden, since the negated test is the same condition that sends the line to
            ' the parent common below.
            VSAC.CommentRoomField = Window.ParentCommon.CommentRoomField
            VSAC.CommentRoomFieldEdited = True
        End If

        ''Changed 5/20/08 for case 83952 need to adjust the manufacturingbranchname based on SN/SDPN
        Dim questionStockDoor As String = ""
        ' Each level is null-checked, so questionStockDoor stays empty when the wrapping, group or
        ' question is missing, the question is hidden, or its value is Nothing.
        If Window.ParentWrapping IsNot Nothing Then
            If Window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing Then
                If Window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing Then
                    If Window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible Then
                        If Window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue IsNot Nothing Then
                            questionStockDoor = Window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
                        End If
                    End If
                End If
            End If
        End If

        ' Series defaults to the window's series name and is replaced by a fixed series name only
        ' for sliding doors or their transoms.
        VSAC.Series = Window.SeriesName
        If CSSharedFunctions.CC_IsFSCSlidingDoor(Window) = True Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(Window) = True Then
            VSAC.Series = "Forgent Series"
        End If

        ''Added 9/4/08 for case # 94876
        Window.LibraryObject.RunPKLibraryClassFunction(230, "Description", "AddLeadTimeExtraDataFields", New Object() {VSAC, Window.ParentCommon})

        ''Added 10/27/09 Teutonic case # 104114 [PKLibrary.WindowsetInitialSetup.CC_Window_Red_Brown_Lining]
        If Window.SeriesName.Contains("Latitude") Or Window.SeriesName.Contains("Windquest") Or Window.SeriesName.Contains("Teutonic") Or Window.SeriesName.Contains("Forgent") Then
            ' For the four listed series, a screen product code or a stock display answer that is
            ' neither empty nor special order picks the first branch name; anything else falls to
            ' the second.
            If ProductCode.Contains("Screen") Or (questionStockDoor <> "" And questionStockDoor <> "None - Special Order") Then
                VSAC.ManufacturingBranchName = "Bradedor"
            Else
                Select Case strCategory2
                    Case "Sash Only", "Panel Only", "Loose Sash"
                        VSAC.ManufacturingBranchName = "Manawa"
                    Case Else
                        VSAC.ManufacturingBranchName = "Manawa"
                End Select
            End If
        ElseIf Window.SeriesName.Contains("Vivante") Then
            Select Case strCategory2
                Case "Sash Only", "Panel Only", "Loose Sash"
                    VSAC.ManufacturingBranchName = "Bradedor"
                Case Else
                    VSAC.ManufacturingBranchName = "Bradedor"
            End Select
        Else
            Select Case strCategory2
                Case "Sash Only", "Panel Only", "Loose Sash"
                    VSAC.ManufacturingBranchName = "Bradedor"
                Case Else
                    VSAC.ManufacturingBranchName = "Bradedor"
            End Select
        End If

        ' Listed hardware codes and any code starting with "Complementary Item" get " Loose"
        ' appended, so a "Handle" line on branch X ends up with the branch name "X Loose".
        If VSAC.ManufacturingBranchName <> "" Then
            Select Case ProductCode
                Case "Crank Handle", "Handle", "Left Panel Stay", "Right Panel Stay", "Window Opening Control Device", "Hinges", "Bypass Handle", "Lift Handle", _
                     "Trim Lock", "Stationary Block", "Evo Operator Cover", "Auxiliary Lock", "Keyed Cylinder", "Sash Limiter", "Left Nite Latch", "Right Nite Latch", _
                     "Keepers"
                    VSAC.ManufacturingBranchName += " Loose"
                Case Else
                    If ProductCode.StartsWith("Complementary Item") Then
                        VSAC.ManufacturingBranchName += " Loose"
                    End If
            End Select
        End If

        ' Category1 copies the final branch name, including any " Loose" suffix.
        VSAC.Category1 = VSAC.ManufacturingBranchName
        VSAC.Category2 = strCategory2

        ' When the window's product runs the BOM, "LIVE" is added, plus "BOXHDWR!" only for crank
        ' handles and handles.
        If CSSharedFunctions.CC_IsMilenixProductRunningBOM(Window) Then
            ConstantSpecialInformation.Add("LIVE")
            Select Case ProductCode
                Case "Crank Handle", "Handle"
                    ConstantSpecialInformation.Add("BOXHDWR!")
            End Select
        End If

        ''Added 04/06/09 for case case 127745 need to allow for Complementary Item Ladders to explode
        If ProductCode.StartsWith("Complementary Item") Then
            ' Complementary items get "EXPDFLT"; the deduplication further down keeps one copy
            ' even if another path adds it again.
            ConstantSpecialInformation.Add("EXPDFLT")
        End If

        ''Changed 5/23/08 seemed to have several threads at the time
        If strCBO = "Yes" Then
            ' Only the exact string "Yes" adds the CBO token.
            ConstantSpecialInformation.Add("CBO")
        End If

        ' Existing primes are cleared so the common's drawing holds only the image region built
        ' here.
        VSAC.oPC.ClearPrimes()
        Dim dr
        dr = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        ' The four lines trace a closed 40 by 40 square from the origin: up, across, down and
        ' back.
        dr.AddLine(0, 0, 0, 40)
        dr.AddLine(0, 40, 40, 40)
        dr.AddLine(40, 40, 40, 0)
        dr.AddLine(40, 0, 0, 0)
        ' strFileName supplies only the file name; the folder part of the path is fixed.
        dr.SetImage("\\fileserver.example\Milenix\Images\General\" & strFileName)

        ' The image region is wrapped in a layer named "Pattern Images" and added to the common's
        ' layers.
        Dim layer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Pattern Images")
        layer.AddPrime(dr)
        VSAC.oPC.oLayers.Add(layer)

        ''Added 8/13/08 for case # 90327
        Dim cltHT As Collections.Hashtable = VSAC.PropertyBag
        If cltHT IsNot Nothing Then
            Dim strKey As String = VSAC.ID.ToString & "Linked Window by Common for Descriptions"
            If Not cltHT.Contains(strKey) Then
                Dim awin As WeltaRia.AWindow = Window
                cltHT.Add(strKey, awin)
            End If
        End If
        ' The window ID is recorded as an extra field whether or not a property bag exists.
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "LinkedWindow", Window.ID.ToString())
        ' The mull list is linked only when one was passed and the property bag exists.
        If MullList IsNot Nothing AndAlso cltHT IsNot Nothing Then
            Dim strKey As String = VSAC.ID.ToString & "Linked Mulls by Common for Descriptions"
            If Not cltHT.Contains(strKey) Then
                Dim awin As WeltaRia.MullList = MullList
                cltHT.Add(strKey, awin)
            End If
        End If
        ''End Addidtion 8/13/08


        ''Added 4/21/08 for case 77845 need to add constant special info to hidden line items
        ''Changed 4/8/09 for 123120 & 123156  Window.CC_IsShowAdditionalLineItems() wasn't working via ShowHide() properly in these cases
        If strShowHide = "Show" Or CSSharedFunctions.CC_IsShowAdditionalLineItems(Window) Then
            ' Shown lines go to the window group; hidden ones go to the parent common and are
            ' tagged "HIDDEN", and every line is tagged "CHILD".
            windowgroup.AdditionalLines.Add(VSAC)
        Else
            Window.ParentCommon.AdditionalLines.Add(VSAC)
            ConstantSpecialInformation.Add("HIDDEN")
        End If
        ConstantSpecialInformation.Add("CHILD")

        ''Added 9/12/08 for issue 96988
        Dim noDupes As List(Of String) = New List(Of String)
        ' Keeps the first occurrence of each non-empty token in order; for example LIVE, CBO,
        ' LIVE, CHILD becomes LIVE, CBO, CHILD.
        For Each constInfo As String In ConstantSpecialInformation
            If constInfo <> "" Then
                If Not noDupes.Contains(constInfo) Then
                    noDupes.Add(constInfo)
                End If
            End If
        Next
        ConstantSpecialInformation.Clear()
        ConstantSpecialInformation.AddRange(noDupes)

        For Each constInfo As String In ConstantSpecialInformation
            ' The separator is added only when Category4 already has text, so tokens LIVE and
            ' CHILD on an empty Category4 give "LIVE;CHILD"; any existing Category4 text is kept
            ' in front.
            If VSAC.Category4 <> "" Then VSAC.Category4 += ";"
            VSAC.Category4 += constInfo
        Next

        For Each constInfo As String In ConstantSpecialInformation
            ' Each token is stored twice, under two different extra-field names.
            VSAC.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("SpecialInformation", constInfo))
            VSAC.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_SpecialInformation", constInfo))
        Next

        ''Added 10/31/08 for case 106380 need to know the categories for the line items when create a new common
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Category1", VSAC.Category1)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Category2", VSAC.Category2)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Category3", VSAC.Category3)
        ' These category fields are recorded after the Category4 join, so they must stay below
        ' that loop to capture all tokens; Category3 and Category5 are not set in this method and
        ' pass through whatever the common already holds.
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Category4", VSAC.Category4)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Category5", VSAC.Category5)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_Series", VSAC.Series)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_ProductCode", VSAC.ProductCode)
        CSSharedFunctions.AddCommonExtraDataFields(VSAC, "Description_ExtraFields_CategoryCode", VSAC.CategoryCode)

    End Sub

#End Region

#Region "Run Bom - Mull functions"

    ''' <summary>
    ''' Based on a mull's windows determine rather or not to run the BOM's code
    ''' </summary>
    ''' <param name="oMull">Incoming mull</param>
    Private Function RunBOM_Mull(ByVal oMull As WeltaRia.Mull) As Boolean
        ' Windows from all four sides are merged into one list. The function returns True at the
        ' first window that runs the BOM, and False when there are none.
        Dim coll As New WindowList
        coll.AddRange(oMull.BottomWindows)
        coll.AddRange(oMull.TopWindows)
        coll.AddRange(oMull.LeftWindows)
        coll.AddRange(oMull.RightWindows)
        For Each Win As WeltaRia.AWindow In coll
            If CSSharedFunctions.CC_RunBOM(Win) Then
                Return True
            End If
        Next
        Return False
    End Function
 
    ''' <summary>
    ''' Based on a submullgroups windowids determine rather or not to run the BOM's code
    ''' </summary>
    ''' <param name="oSMG">Incoming submullgroup</param>
    Private Function RunBOM_SMG(ByVal oSMG As MullHelpers.SubMullGroup) As Boolean
        ' Same test as the mull version, applied to the sub-mull group's windows; an empty group
        ' yields False.
        For Each Win As WeltaRia.AWindow In oSMG.WIDs
            If CSSharedFunctions.CC_RunBOM(Win) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Find the question for a give question group
    ''' </summary>
    ''' <returns>true if found</returns>
    Private Function FindQuestion(ByVal oQG As WeltaRia.QuestionGroup, ByVal strQuestion As String, ByRef oQ As WeltaRia.Question) As Boolean
        ' oQ is reset first, so the caller never keeps an earlier reference; the result is False
        ' when the group is Nothing or has no such question.
        oQ = Nothing
        If Not oQG Is Nothing Then
            oQ = oQG.Questions(strQuestion)
        End If
        If Not oQ Is Nothing Then Return True
        Return False
    End Function

#End Region

#End Region

#Region "Need copy of this calls from WindowsetGeneratedScript class"

    ''' <summary>
    ''' Call for which types of subunits to breakout or expand for a given window
    ''' </summary>
    Public Overrides Function GetSubUnitTypesToBreakout(ByRef windowset As AWindowset, ByRef wtc As WindowTemplateCombo) As List(Of SubUnitTypes)
        ' The capacity of 1 is only an initial size hint; the list still grows as needed.
        Dim list As New System.Collections.Generic.List(Of SubUnitTypes)(1)
        Dim isSystem As Boolean = False
        ' A single system-type window makes the whole windowset break out only SubSystem subunits;
        ' otherwise the base class decides.
        For Each win As Window In windowset.Windows
            If win.ProductType = ProductTypes.System Then
                isSystem = True
                Exit For
            End If
        Next
        If isSystem Then
            list.Add(SubUnitTypes.SubSystem)
        Else
            list = MyBase.GetSubUnitTypesToBreakout(windowset, wtc)
        End If
        Return list
    End Function

    ''' <summary>
    ''' Call for which types of subunits to create for a given window
    ''' </summary>
    Public Overrides Function GetSubUnitTypesToCreate(ByRef window As AWindow) As List(Of SubUnitTypes)
        Dim list As New System.Collections.Generic.List(Of SubUnitTypes)(1)
        ' Only a window that is not already a subunit and is of system type gets SubSystem; every
        ' other window returns the base result directly.
        If window.SubUnitType = SubUnitTypes.none And window.ProductType = ProductTypes.System Then
            list.Add(SubUnitTypes.SubSystem)
        Else
            Return MyBase.GetSubUnitTypesToCreate(window)
        End If
        Return list
    End Function

    ''' <summary>
    ''' Gets a list of all subunits in the window hierarchy for a given subunit type
    ''' </summary>
    Private Function GetAllSubunitsFromWindowByType(ByVal oWindow As AWindow, ByVal SubUnitType As SubUnitTypes, ByVal oSubUnitList As WindowList) As WindowList
        Dim oSubunit As AWindow
        ' A matching subunit is added and not searched further, while a non-matching one is
        ' searched recursively; the same list passed in is filled and returned.
        For Each oSubunit In oWindow.SubUnits
            If oSubunit.SubUnitType = SubUnitType Then
                oSubUnitList.Add(oSubunit)
            Else
                GetAllSubunitsFromWindowByType(oSubunit, SubUnitType, oSubUnitList)
            End If
        Next
        Return oSubUnitList
    End Function

    ''' <summary>
    ''' The default AfterWindowSetInitialize method. All modifications of the window set should
    ''' occur in this method.
    ''' </summary>
    ''' <param name="windowset">
    ''' The window set that is being modified.
    ''' </param>
    Public Overrides Sub AfterWindowSetInitialize(ByVal windowset As AWindowset)
        ' Only the base initialization runs; windowset changes belong here.
        MyBase.AfterWindowSetInitialize(windowset)
    End Sub

#End Region

#Region "LoadWindowGroupPKSerialization"

    Public Overrides Function LoadWindowGroupPKSerialization(ByVal windowgroup As WeltaRia.AWindowGroup, ByVal windowgroupnode As XmlNode) As String
        ' The base result is returned unchanged; the code after this only adjusts the group's
        ' commons.
        Dim strReturn As String = MyBase.LoadWindowGroupPKSerialization(windowgroup, windowgroupnode)

        ''Added 7/23/08 for case 92073 need to senitize the common questions
        windowgroup.CalcMullWindowGroups(True)

        ' Gathers distinct parent commons by reference identity, so a common shared by several
        ' windows is processed once.
        Dim oRefCommon As New CommonList
        For Each oWS As Windowset In windowgroup.WindowSets
            For Each oWin As Window In oWS.Windows
                Dim bAlreadyThere As Boolean = False
                ' Scans the whole list without stopping early; any match marks the common as
                ' already collected.
                For iCtr As Integer = 0 To oRefCommon.Count - 1

                    If oWin.ParentCommon Is oRefCommon(iCtr) Then
                        bAlreadyThere = True
                    End If

                Next

                If Not bAlreadyThere Then
                    oRefCommon.Add(oWin.ParentCommon)
                End If

            Next
        Next

        ' For each distinct common, display names are changed first and then appended, in that
        ' order.
        For Each oVSAC As WeltaRia.AVSACommon In oRefCommon
            CSSharedFunctions.ChangeQADisplayNames(oVSAC)
            CSSharedFunctions.AppendQADisplayNames(oVSAC)
        Next
        ''end Added 7/23/08

        Return strReturn
    End Function

#End Region

End Class
