' Shared helpers that derive product names, check user permissions and look up radius-head frame
' or sash materials for a window. Tree-based names are read from the Tree table through
' FillAttributeDataset, using the window's library object. The two name formatters start from the
' tree name returned by CustomString("ReturnProductTreeName") and adjust it from back-end question
' answers and CC_ checks. The material lookup combines answers and dimensions into keys for the
' Attributes table, then picks the best-fitting row. The permission helpers keep no state: each
' one tests only the objects passed in, and the internal-options check delegates to the
' security-setting check.
Imports System.Text
Imports System.Data.OleDb
Imports System.Data
Imports System.Drawing
Imports System.Math

Imports TormeVex
Imports TormeVex.BackEndServices
Imports ZALDETIA.User

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Shared Functions"

    ''' <summary>
    ''' Returns actual tree name of the product
    ''' </summary>
    ''' <param name="oWindow">Window Object</param>
    Private Shared Function GetProductTreeName(ByVal oWindow As Window) As String
        ' Stays empty when the Tree lookup returns no table or no rows, so callers must handle an
        ' empty name.
        Dim strProductName As String = ""
        Dim strSQL As New StringBuilder
        Dim dtProductTreeName As DataTable = Nothing

        'First query parent
        'Then query parent's parent if available
        strSQL.Append("SELECT NAME, PARENT FROM Tree WHERE ID = " & oWindow.ParentWindowset.TreeID)
        ' FillAttributeDataset fills dtProductTreeName through its argument, so the Nothing and
        ' row-count guard below covers the case where it is left unset.
        FillAttributeDataset(strSQL.ToString, dtProductTreeName, oWindow.LibraryObject)

        If Not dtProductTreeName Is Nothing AndAlso dtProductTreeName.Rows.Count > 0 Then
            ' Only the first row is used, because the loop always ends at the Exit For after one
            ' pass.
            For Each row As DataRow In dtProductTreeName.Rows
                strProductName = row("NAME").ToString
                'Specific product name checks for builders
                If strProductName = "Interior Doors - Advantage Series" Or strProductName = "Parts" Or oWindow.ParentWindowset.DisplayName = "Other Milenix Item" Or _
                    oWindow.ParentWindowset.DisplayName = "Other Milenix Part" Or oWindow.ParentWindowset.DisplayName = "Lineal/Bulk Parts" Then
                    ' For these node names or windowset display names, the windowset's display
                    ' name replaces the tree node name. For example, a node named "Parts" yields
                    ' the display name instead.
                    strProductName = oWindow.ParentWindowset.DisplayName
                End If

                ' This runs after the display-name override, so a matching windowset name wins
                ' over it; the Nothing guard keeps Contains from being called on a missing name.
                If Not oWindow.ParentWindowset.Name Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("myQ Pet Portal") Then
                    strProductName = "Exterior Swinging Door"
                End If

                ' Generic construction-type nodes are replaced by their parent's name. For
                ' example, a node "Replacement" whose PARENT row is named X returns X. A display
                ' name of "Replacement" also triggers this even when the node name differs.
                If strProductName = "New Construction (2.0)" Or strProductName = "New Construction" Or strProductName = "Replacement" Or oWindow.ParentWindowset.DisplayName = "Replacement" Then
                    ' A PARENT of DBNull or 0 marks a root node, so the node's own name (or the
                    ' override) is kept.
                    If Not IsDBNull(row("PARENT")) AndAlso Not row("PARENT") = 0 Then
                        Dim strSQLComp As New StringBuilder
                        Dim dtProductParent As DataTable = Nothing

                        strSQLComp.Append("SELECT NAME FROM Tree WHERE ID = " & row("Parent"))
                        FillAttributeDataset(strSQLComp.ToString, dtProductParent, oWindow.LibraryObject)

                        ' Only the first parent row is read; the ID lookup is expected to match at
                        ' most one node.
                        For Each rowComp As DataRow In dtProductParent.Rows
                            strProductName = rowComp("NAME").ToString
                            Exit For
                        Next
                    End If
                End If

                ' Leaves the loop after the first row regardless of the branches taken above.
                Exit For
            Next
        End If

        Return strProductName
    End Function

    ''' <summary>
    ''' Checks clients user group info for external / internal administrator
    ''' </summary>
    ''' <returns>true / false</returns>
    Public Shared Function IsUserAuthorized_InternalOptions(ByVal oUserObject As clsUser) As Boolean
        ' A Nothing user always gets False. The manufacturer flag alone grants access; otherwise
        ' the named security setting decides.
        If Not oUserObject Is Nothing Then
            If oUserObject.Manufacturer OrElse _
                IsUserAuthorized_SecuritySetting(oUserObject, "Milenix_CanViewInternalOptions") = True Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function IsUserAuthorized_SecuritySetting(ByVal oUserObject As clsUser, _
                                                       ByVal strSecuritySettingName As String) As Boolean
        ' An empty or missing security XML, or an empty setting name, gives False without
        ' searching.
        If Not oUserObject Is Nothing AndAlso _
            Not oUserObject.SecurityXML Is Nothing AndAlso _
            oUserObject.SecurityXML <> "" AndAlso _
            strSecuritySettingName <> "" Then
            ' This is a plain text search, not XML parsing: the tag must appear exactly as "<Name
            ' value="1" />" with this spacing. A value of "0", or "/>" with no preceding space,
            ' yields False.
            If oUserObject.SecurityXML.Contains("<" & strSecuritySettingName & " value=""1"" />") Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function IsUserAuthorized_ClientGrouping(ByVal oClientInfo As ClientInfo, _
                                                           ByVal strIntegrationID As String) As Boolean
        ' Needs a non-empty integration ID and a grouping list; an empty list gives False.
        If Not oClientInfo Is Nothing AndAlso _
                Not oClientInfo.Groupings Is Nothing AndAlso _
                strIntegrationID <> "" Then
            ' Returns True at the first grouping whose IntegrationID equals the requested ID;
            ' duplicates make no difference.
            For Each objClientGrouping As ClientGrouping In oClientInfo.Groupings
                If objClientGrouping.IntegrationID = strIntegrationID Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    '''<summary>
    '''Traverses the tree 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <param name="iTreeID"></param>
    ''' <returns>Boolean true/false</returns>
    Private Shared Function IsComplementaryProducts(ByVal oWindow As Window, ByVal iTreeID As Integer)
        ' Walks up the Tree table recursively from iTreeID and returns True if the starting node
        ' or any ancestor is named "Complementary Products".
        Dim strProductName As String = ""
        Dim iParent As Integer
        Dim strSQL As New StringBuilder
        Dim oDataTable As New DataTable

        strSQL.Append("SELECT NAME, PARENT FROM Tree WHERE ID = " & iTreeID)
        FillAttributeDataset(strSQL.ToString, oDataTable, oWindow.LibraryObject)
        If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then
            For Each row As DataRow In oDataTable.Rows
                strProductName = row("NAME").ToString
                ' A DBNull PARENT is treated as 0, the marker for a root node that ends the walk.
                iParent = If(IsDBNull(row("PARENT")), 0, CInt(row("PARENT")))
                ' Both branches return on the first row that has a match or a parent. Only a
                ' parentless node with another name falls through, ending in False.
                If strProductName = "Complementary Products" Then
                    Return True
                Else
                    If iParent <> 0 Then
                        Return IsComplementaryProducts(oWindow, iParent)
                    End If
                End If
            Next
        End If
        Return False
    End Function

    Private Shared Function GetCreatedProductType(ByVal oWindow As AWindow) As String
        ' The tree name comes from the custom string handler, so it already carries that handler's
        ' adjustments.
        Dim strTreeName As String = CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim strType As String
        Dim strAnswerName As String = "Model"
        Dim strAnswerGroupName As String = "Unit"
        Dim strFinalName As String = ""

        ' Reads the Model answer from the Unit question group; an empty string is the default when
        ' it is unanswered.
        strType = GetQuestionCurrentBackEndValue(oWindow, strAnswerGroupName, strAnswerName, True, "")

        ' The frame-model answer inserts "-Pocket". For example, series "S" and tree name "T" give
        ' "S-Pocket T"; any other model gives "S-T".
        If strType = "Replacement : 3 1/4"" Frame" Then
            strFinalName = oWindow.SeriesName.ToString & "-Pocket " & strTreeName
        Else
            strFinalName = oWindow.SeriesName.ToString & "-" & strTreeName
        End If

        Return strFinalName

    End Function
    'Used to format windows created inside of Vinyl Preset
    Private Shared Function GetWindowProductName(ByVal oWindow As AWindow) As String
        ' Starting name, which the sliding-door mapping and the bay or casement rules below may
        ' replace entirely.
        Dim strTreeName As String = CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim IsVinyl As Boolean
        Dim IsCasement As Boolean
        Dim IsAwning As Boolean
        Dim IsCasementBow As Boolean
        Dim IsCasementBay As Boolean
        Dim IsDoubleHungBay As Boolean
        Dim IsSingleHungBay As Boolean
        Dim IsForgent As Boolean
        Dim strHinging As String
        Dim strWindowLocation As String
        Dim strModel As String

        ' For sliding doors, the enum name of the product type replaces the tree name. Bi-parting
        ' maps to Gliding, bi-passing variants map to their Sliding-prefixed types, and any other
        ' type keeps its own enum name.
        If CC_IsSlidingDoor(oWindow) Then
            Select Case oWindow.ProductType
                Case ProductTypes.BiParting
                    strTreeName = ProductTypes.Gliding.ToString
                Case ProductTypes.BiPassing
                    strTreeName = ProductTypes.SlidingBiPassing.ToString
                Case ProductTypes.BiPassing_3Panel
                    strTreeName = ProductTypes.SlidingBiPassing_3Panel.ToString
                Case ProductTypes.BiPassing_SingleTrack
                    strTreeName = ProductTypes.Sliding_BiPassing_SingleTrack.ToString
                Case ProductTypes.BiPassing_SingleTrack_4Panel
                    strTreeName = ProductTypes.Sliding_BiPassing_SingleTrack_4Panel.ToString
                Case Else
                    strTreeName = oWindow.ProductType.ToString
            End Select
        End If

        ' All flags and answers are gathered once before branching; later rules depend on their
        ' combinations rather than on any single one.
        IsVinyl = CC_IsVinyl(oWindow)
        IsCasement = CC_IsCasement(oWindow)
        IsAwning = CC_IsAwning(oWindow)
        IsCasementBow = CC_IsCasementBow(oWindow)
        IsCasementBay = CC_IsCasementBay(oWindow)
        IsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        IsSingleHungBay = CC_IsSingleHungBay(oWindow)
        IsForgent = CC_IsForgent(oWindow)
        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        strWindowLocation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        ' Bay or bow casements become the picture name when the Unit group's Hinging answer is "S"
        ' or its Center Picture answer is "Yes", and the unit's location is Center. A vinyl unit
        ' with Hinging "S" becomes the picture name at any location; all others become "Casement".
        If IsCasementBay Or IsCasementBow Then
            If (strHinging = "S" Or strWindowLocation = "Yes") And oWindow.WindowLocation.ToString = "Center" Then
                strTreeName = "Casement/Awning Picture"
            ElseIf IsVinyl And strHinging = "S" Then
                strTreeName = "Casement/Awning Picture"
            Else
                strTreeName = "Casement"
            End If

        ElseIf IsDoubleHungBay Then
            ' The Studio name needs both a "Yes" Center Picture answer and the Center location; a
            ' side unit stays "Double Hung".
            If strWindowLocation = "Yes" And oWindow.WindowLocation.ToString = "Center" Then
                strTreeName = "Double Hung Studio"
            Else
                strTreeName = "Double Hung"
            End If

        ElseIf IsSingleHungBay Then
            ' Follows the same Studio rule as the double-hung bay branch.
            If strWindowLocation = "Yes" And oWindow.WindowLocation.ToString = "Center" Then
                strTreeName = "Single Hung Studio"
            Else
                strTreeName = "Single Hung"
            End If
        ElseIf (IsCasement Or IsAwning) And strHinging = "S" And IsVinyl And IsForgent = False Then
            strTreeName = "Casement/Awning Picture"
        ElseIf IsCasement And strHinging = "S" And IsForgent Then
            strTreeName = "Casement"
        ElseIf IsAwning And strHinging = "S" And IsForgent Then
            strTreeName = "Awnings"
        End If

        ' The suffix is appended after naming. A vinyl double-hung bay always gets the frame
        ' suffix, whatever its model; for example, "Double Hung" becomes "Double Hung-Replacement
        ' : 3 1/4" Frame". The sash suffix needs vinyl as well as the matching model.
        If strModel = "Replacement : 3 1/4"" Frame" Or (IsDoubleHungBay And IsVinyl) Then
            strTreeName = strTreeName & "-Replacement : 3 1/4"" Frame"
        ElseIf strModel = "Replacement : 1 7/16"" Sash" And IsVinyl Then
            strTreeName = strTreeName & "-Replacement : 1 7/16"" Sash"
        End If

        Return strTreeName
    End Function

    ''' <summary>
    ''' Returns an Attributes material value for a radius-head frame ("FrameMaterial") or sash
    ''' ("SashMaterial"). It returns "CustomFunctionDoesNotApply" when the window is out of scope,
    ''' and an empty string when the shape or function is unmatched or no row fits.
    ''' </summary>
    Private Shared Function GetRadiusSashMaterial(ByVal oWindow As AWindow, _
                                                   ByVal strFunction As String)
        Dim IsRadius As Boolean
        Dim IsDoor As Boolean
        Dim strOperationName As String
        Dim strSQL As String = ""
        Dim strMaterial As String = ""
        Dim sngJambWidth As Single
        Dim strJambWidth As String
        Dim strShape As String
        Dim strSQL2 As String
        Dim ds As DataTable
        Dim row2 As DataRow
        Dim sngHeadHeight As Single = 0
        Dim sngMaxHeadHeight As Single = 0
        Dim strHeadHeight As String
        Dim strHeadType As String = ""
        Dim strStileType As String = ""
        Dim strMaterialHeadType As String
        Dim sngMaxShortSide As Single = 0
        Dim sngShortSide As Single
        Dim sngJambHeight As Single
        Dim strJambHeight As String
        Dim sngStileWidth As Single
        Dim strStileWidth As String = ""
        Dim sngMaxSashShortSide As Single
        Dim sngSashShortSide As Single
        Dim strSashShortSide As String
        Dim sngMaxSashStileWidth As Single
        Dim sngSashStileWidth As Single
        Dim strSashStileWidth As String
        Dim strSubUnitName As String = ""
        Dim sngFrameRadius As Single

        IsRadius = CC_IsRadiusHead(oWindow)
        IsDoor = CC_IsExteriorDoor(oWindow)

        ' Jamb depth comes from the parent wrapping's Casing-Jambs-Trim group and is converted
        ' from fraction text by Frac2Num; it is only used for Inswing bucket suffixes.
        strJambWidth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        sngJambWidth = CommonConstants.Frac2Num(strJambWidth)

        strOperationName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")

        strShape = oWindow.Shape.ToString
        strMaterial = ""

        ' Runs after the answers are read. If any one of the series, radius-head or exterior-door
        ' tests fails, the sentinel is returned instead of a material.
        If oWindow.SeriesName.ToString <> "Ultra Series" Or IsRadius = False Or IsDoor = False Then
            Return "CustomFunctionDoesNotApply"
        End If

        If strFunction = "FrameMaterial" Then
            Select Case strShape
                ' Half-round frame rows are keyed by "HalfRound-Frame" and the operation name.
                ' Inswing adds a jamb bucket; for example, a jamb of 5.0 is above 4.625 and at
                ' most 5.625, giving "Inswing/5-9".
                Case "HalfRound", "HalfRoundAboveSpringline"
                    sngHeadHeight = 0
                    strHeadHeight = "HalfRound-Frame"
                    strMaterialHeadType = strOperationName
                    If strOperationName = "Inswing" Then
                        If sngJambWidth <= 4.625 Then
                            strMaterialHeadType = strMaterialHeadType & "/4-9"
                        ElseIf sngJambWidth <= 5.625 Then
                            strMaterialHeadType = strMaterialHeadType & "/5-9"
                        ElseIf sngJambWidth <= 6.625 Then
                            strMaterialHeadType = strMaterialHeadType & "/6-9"
                        Else
                            strMaterialHeadType = strMaterialHeadType & "/7"
                        End If
                    End If
                    ' The Frame Radius dimension acts as the height limit; when it is missing the
                    ' limit stays 0, so no row with a positive Attr3 qualifies.
                    If Not oWindow.Dimensions("Frame Radius") Is Nothing Then
                        sngHeadHeight = oWindow.Dimensions("Frame Radius").Value
                    End If
                    sngMaxHeadHeight = 0
                    strSQL2 = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strHeadHeight, "'", "''") & "' AND Attr2 = '" & Replace(strMaterialHeadType, "'", "''") & "'"
                    ds = Nothing
                    FillAttributeDataset(strSQL2, ds, oWindow.LibraryObject)
                    ' Picks the row with the largest Attr3 that does not exceed the radius. For
                    ' example, Attr3 values 20, 30 and 40 with radius 35 select 30; on ties the
                    ' first row is kept.
                    For Each row2 In ds.Rows
                        If Not row2 Is Nothing Then
                            strHeadHeight = CStr(row2.Item("Attr3"))
                            If CSng(strHeadHeight) <= sngHeadHeight And CSng(strHeadHeight) > sngMaxHeadHeight Then
                                sngMaxHeadHeight = CSng(strHeadHeight)
                                strMaterial = CStr(row2.Item("AttrValue"))
                            End If
                        End If
                    Next
                ' Eyebrow frame keys embed the operation name in Attr1, and Inswing has an extra
                ' break at 6.75 that gives "/6-11".
                Case "Eyebrow", "EyebrowAboveSpringline"
                    strHeadHeight = "Segment-Frame-" & strOperationName
                    If strOperationName = "Inswing" Then
                        If sngJambWidth <= 4.625 Then
                            strHeadHeight = strHeadHeight & "/4-9"
                        ElseIf sngJambWidth <= 5.625 Then
                            strHeadHeight = strHeadHeight & "/5-9"
                        ElseIf sngJambWidth <= 6.625 Then
                            strHeadHeight = strHeadHeight & "/6-9"
                        ElseIf sngJambWidth <= 6.75 Then
                            strHeadHeight = strHeadHeight & "/6-11"
                        Else
                            strHeadHeight = strHeadHeight & "/7"
                        End If
                    End If
                    sngShortSide = 0
                    If Not oWindow.Dimensions("Frame Short Side") Is Nothing Then
                        ' The short side is the window height minus the Frame Short Side
                        ' dimension; it stays 0 if the dimension is missing.
                        sngShortSide = oWindow.Height - oWindow.Dimensions("Frame Short Side").Value
                    End If
                    sngJambHeight = oWindow.Width
                    sngMaxShortSide = 0
                    strHeadType = ""
                    strSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strHeadHeight, "'", "''") & "'"
                    ds = Nothing
                    FillAttributeDataset(strSQL, ds, oWindow.LibraryObject)
                    ' First pass: find the largest Attr2 not above the window width, keeping its
                    ' text so it matches exactly as the Attr2 key in the second query. For
                    ' example, 36, 48 and 60 with width 50 give "48".
                    For Each row2 In ds.Rows
                        If Not row2 Is Nothing Then
                            strJambHeight = CStr(row2.Item("Attr2"))
                            If CSng(strJambHeight) <= sngJambHeight And CSng(strJambHeight) > sngMaxShortSide Then
                                sngMaxShortSide = CSng(strJambHeight)
                                strHeadType = CStr(row2.Item("Attr2"))
                            End If
                        End If
                    Next
                    ' Second pass, run only when a width row matched: pick the smallest Attr3 not
                    ' above the short side, starting from 999. For example, 10, 12 and 14 with
                    ' short side 13 select 10.
                    If strHeadType <> "" Then
                        sngStileWidth = 999
                        strSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strHeadHeight, "'", "''") & "' AND Attr2 = '" & Replace(strHeadType, "'", "''") & "'"
                        ds = Nothing
                        FillAttributeDataset(strSQL, ds, oWindow.LibraryObject)
                        For Each row2 In ds.Rows
                            If Not row2 Is Nothing Then
                                strStileWidth = CStr(row2.Item("Attr3"))
                                If CSng(strStileWidth) <= sngShortSide And CSng(strStileWidth) < sngStileWidth Then
                                    sngStileWidth = CSng(strStileWidth)
                                    strMaterial = CStr(row2.Item("AttrValue"))
                                End If
                            End If
                        Next
                    End If
            End Select
        ElseIf strFunction = "SashMaterial" Then
            Select Case strShape
                Case "HalfRound", "HalfRoundAboveSpringline"
                    sngFrameRadius = 0
                    ' Half-round sash rows are keyed by "HalfRound-Sash" and the stile type.
                    strSubUnitName = "HalfRound-Sash"
                    strStileType = "4-5/8 Stiles"
                    ' The stile type defaults to 4-5/8 and switches to 6" when any stile sub-unit
                    ' of any slab is wider than 4.625. Exit For leaves only the inner loop, but
                    ' later slabs can only set the same value.
                    For Each item As AWindow In oWindow.SubUnits
                        If item.SubUnitName.Contains("Slab") Then
                            For Each itm2 As AWindow In item.SubUnits
                                If itm2.SubUnitName.Contains("Stile") AndAlso Not itm2.Dimensions("Stile Width") Is Nothing Then
                                    If itm2.Dimensions("Stile Width").Value > 4.625 Then
                                        strStileType = "6"" Stiles"
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    Next
                    If Not oWindow.Dimensions("Frame Radius") Is Nothing Then
                        sngFrameRadius = oWindow.Dimensions("Frame Radius").Value
                    End If
                    sngMaxSashShortSide = 0
                    ' Uses the same largest-not-exceeding rule as the frame case, with Frame
                    ' Radius as the limit (0 if the dimension is missing).
                    strSQL2 = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strSubUnitName, "'", "''") & "' AND Attr2 = '" & Replace(strStileType, "'", "''") & "'"
                    ds = Nothing
                    FillAttributeDataset(strSQL2, ds, oWindow.LibraryObject)
                    For Each row2 In ds.Rows
                        If Not row2 Is Nothing Then
                            strHeadHeight = CStr(row2.Item("Attr3"))
                            If CSng(strHeadHeight) <= sngFrameRadius And CSng(strHeadHeight) > sngMaxSashShortSide Then
                                sngMaxSashShortSide = CSng(strHeadHeight)
                                strMaterial = CStr(row2.Item("AttrValue"))
                            End If
                        End If
                    Next

                Case "Eyebrow", "EyebrowAboveSpringline"
                    strSubUnitName = "Segment-Sash"
                    strStileType = "4-5/8 Stiles"
                    For Each item As AWindow In oWindow.SubUnits
                        If item.SubUnitName.Contains("Slab") Then
                            For Each itm2 As AWindow In item.SubUnits
                                If itm2.SubUnitName.Contains("Stile") AndAlso Not itm2.Dimensions("Stile Width") Is Nothing Then
                                    If itm2.Dimensions("Stile Width").Value > 4.625 Then
                                        strStileType = "6"" Stiles"
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' Here the stile type is part of Attr1, for example "Segment-Sash-6" Stiles",
                    ' rather than a separate Attr2 key.
                    strSubUnitName = strSubUnitName & "-" & strStileType
                    sngSashShortSide = 0
                    If Not oWindow.Dimensions("Frame Short Side") Is Nothing Then
                        sngSashShortSide = oWindow.Height - oWindow.Dimensions("Frame Short Side").Value
                    End If
                    sngSashStileWidth = oWindow.Width
                    sngMaxSashStileWidth = 0
                    strSashStileWidth = ""
                    strSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strSubUnitName, "'", "''") & "'"
                    ds = Nothing
                    FillAttributeDataset(strSQL, ds, oWindow.LibraryObject)
                    ' First pass: the largest Attr2 not above the width is stored in
                    ' strStileWidth, whose initial empty value means no row fit.
                    For Each row2 In ds.Rows
                        If Not row2 Is Nothing Then
                            strSashStileWidth = CStr(row2.Item("Attr2"))
                            If CSng(strSashStileWidth) <= sngSashStileWidth And CSng(strSashStileWidth) > sngMaxSashStileWidth Then
                                sngMaxSashStileWidth = CSng(strSashStileWidth)
                                strStileWidth = CStr(row2.Item("Attr2"))
                            End If
                        End If
                    Next
                    If strStileWidth <> "" Then
                        strSQL2 = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 263 AND Attr1 = '" & Replace(strSubUnitName, "'", "''") & "' AND Attr2 = '" & Replace(strStileWidth, "'", "''") & "'"
                        ds = Nothing
                        FillAttributeDataset(strSQL2, ds, oWindow.LibraryObject)
                        For Each row2 In ds.Rows
                            If Not row2 Is Nothing Then
                                strSashShortSide = CStr(row2.Item("Attr3"))
                                ' The running limit starts at the chosen Attr2 value, so this
                                ' keeps the smallest Attr3 that is at least the short side and
                                ' below that Attr2. For example, Attr2 48, short side 10 and Attr3
                                ' values 12, 8 and 11 select 11.
                                If CSng(strSashShortSide) >= sngSashShortSide And CSng(strSashShortSide) < sngMaxSashStileWidth Then
                                    sngMaxSashStileWidth = CSng(strSashShortSide)
                                    strMaterial = CStr(row2.Item("AttrValue"))
                                End If
                            End If
                        Next
                    End If
            End Select
        End If

        ' An empty string here means the shape or function was not handled, or no Attributes row
        ' fit the dimensions.
        Return strMaterial
    End Function

#End Region

End Class
