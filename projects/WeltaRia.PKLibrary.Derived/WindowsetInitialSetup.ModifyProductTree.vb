' Prunes the product tree offered for a window set before the base class receives it. It removes
' top-level nodes, child nodes and, in one place, grandchildren according to the user's security
' XML, the client's grouping IntegrationIDs, the configured mode and an admin check. The one
' override first scans every window of the set and empties the whole tree if it finds an impact or
' hurricane product without authorization. It then runs a fixed sequence of top-level removals,
' followed by a single pass over the surviving top-level nodes that filters their children. The
' pruned list is finally passed to MyBase.ModifyProductTree, whose result is returned.
Option Explicit On
Option Strict On

Imports System.Math

Imports ZALDETIA.Data
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Services

Imports WeltaRia.Interface
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports System.Linq

Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

    ''' <summary>
    ''' Changes the passed tree in place, then returns what the base implementation makes of it. A
    ''' LowerWSID above zero enables the per-window scan, and zero or less skips it. Every rule
    ''' below matches DisplayName either by exact, case-sensitive equality or by String.Contains, so
    ''' a node whose display text differs by even one character is not affected by the rule meant
    ''' for it.
    ''' </summary>
    Public Overrides Function ModifyProductTree(ByVal tree As Data.TreeNodeList, ByVal LowerWSID As Integer) As Data.TreeNodeList

        Dim SuppressWood As Boolean = False
        Dim SuppressImpact As Boolean = False
        Dim UserAccessedHiddenProducts As Boolean = False
        Dim UserAccessedPartsConfigurator As Boolean = False
        Dim DevMode As Boolean = False
        Dim TestMode As Boolean = False
        Dim CurrentMode As String

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Supress products if:
        ' The user is a Rep and the window requirements are met.
        ' The user cannot access hidden products like heritage or wood when they're not allowed.
        Dim bIsAdmin As Boolean = CSSharedFunctions.IsUserAuthorized_InternalOptions(UserObject)

        ' The mode is read once for the whole method. A Nothing setting, or any value other than
        ' the two exact strings tested, leaves both mode flags False, and the child-node rules
        ' further down all treat that case the same way.
        CurrentMode = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Mode)
        If Not CurrentMode Is Nothing AndAlso CurrentMode = "Dev" Then
            DevMode = True
        End If
        If Not CurrentMode Is Nothing AndAlso CurrentMode = "Test" Then
            TestMode = True
        End If
        UserAccessedHiddenProducts = False
        UserAccessedPartsConfigurator = False
        '++++++++++++++++++++++++++++++++++++++++++++++++
        ' find reasons to hide for all users based on the window properties
        If Not LibraryObject Is Nothing Then
            ' Each level is checked for Nothing before the next is dereferenced, so a missing
            ' library object, user object or SecurityXML leaves both access flags False.
            If Not LibraryObject.UserObject Is Nothing Then
                If Not LibraryObject.UserObject.SecurityXML Is Nothing Then
                    ' The security checks are plain substring searches on the XML text, so the key
                    ' text appearing anywhere in the document sets the flag, whatever element or
                    ' attribute surrounds it.
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessHiddenProducts") Then
                        UserAccessedHiddenProducts = True
                    End If
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessPartsConfigurator") Then
                        UserAccessedPartsConfigurator = True
                    End If
                End If
            End If
        End If
        '++++++++++++++++++++++++++++++++++++++++++++++

        If LowerWSID > 0 And Not gWindowSet Is Nothing Then

            ' check each window of the window set for suppressed wood and impact products
            If Not gWindowSet.ParentCommon Is Nothing Then

                ' Flags are only ever set to True inside these loops, never reset. One matching
                ' window in any parent is therefore enough, and the scan still visits every window
                ' because it never exits early.
                For Each parentCommon As VSACommon In gWindowSet.ParentCommon

                    For Each win As Window In parentCommon.Windows

                        ' Each value is read from a question by section name and question name.
                        ' ProductPerformance must be a string rather than Nothing, because
                        ' Contains is called on it directly below.
                        Dim Unit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Model")
                        Dim CladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Clad Profile")

                        Dim ProductPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Performance", "Performance")
                        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Sash Material")

                        Dim DisplayUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Display Unit")

                        ' And binds tighter than Or, so this reads as (first series And any of the
                        ' four model, profile or material conditions) Or second series. A window
                        ' of the second series sets the flag whatever its model, while a window of
                        ' the first series needs at least one of the four listed values.
                        If win.SeriesName = "Heritage Series" And (Unit = "Magnum" Or Unit = "Old World Classic" Or CladProfile = "No" Or SashMaterial = "Fiberglass") Or _
                            win.SeriesName = "Vivante Windows and Doors" Then
                            SuppressWood = True
                        End If

                        ' And binds tighter than AndAlso, so the authorization call runs only for
                        ' a window whose performance text contains either phrase and whose series
                        ' name lacks the excluded word. For example, performance containing the
                        ' impact word on a series without that word, with no authorization, sets
                        ' the flag.
                        If (ProductPerformance.Contains("Impact") Or ProductPerformance.Contains("Hurricane Zone")) And Not win.SeriesName.Contains("Windquest") AndAlso Not CSSharedFunctions.CC_IsImpactAuthorized(win) Then
                            SuppressImpact = True
                        End If


                    Next

                Next

            End If
        Else
            ' Special Section only to be user for Parts Configurator
            If LowerWSID <= 0 Then
                '' Nothing to do here right now
            End If
        End If

        ' A single unauthorized impact window anywhere in the set clears the whole top level.
        ' Every later rule then runs over an empty list and does nothing, and the base call
        ' receives an empty tree.
        If SuppressImpact Then
            tree.Clear()
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Supress a product if a client or user grouping requires it to be suppressed.
        ' This is the catch all for all other products.

        ' Suppress everybody from accessing the tree to create price books from the tree
        If Not UserObject Is Nothing Then
            ' The node is removed for every user object that has a non-Nothing UserName. With no
            ' user object, or no name, it stays.
            If Not UserObject.UserName Is Nothing Then
                ' The loop's upper bound is fixed when the loop starts. Removing an item inside
                ' the loop only works because Exit For leaves straight afterwards, before a
                ' shifted index could run past the end. As a result, at most one node with this
                ' name is removed.
                For i1 As Integer = 0 To tree.Count - 1
                    If tree(i1).DisplayName = "Unit Displays" Then
                        tree.Remove(tree(i1))
                        Exit For
                    End If
                Next
            End If
        End If
        '''''''''''' TEMP REMOVAL
        For i1 As Integer = 0 To tree.Count - 1
            ' This removal has no condition. Like the other indexed loops, it removes only the
            ' first exact match.
            If tree(i1).DisplayName = "Test Item" Then
                tree.Remove(tree(i1))
                Exit For
            End If
        Next

        ' suppress the Teutonic in the tree if not allowed for that locale
        Dim bShowTeutonicSeries As Boolean = True
        ' The same pattern repeats for each series below. A flag starts True, and any grouping
        ' whose IntegrationID appears in the Case clears it. The node is removed only while the
        ' flag is still True, so the series stays visible only for clients that carry one of the
        ' listed groupings.
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "4500", "TTONLY"
                            bShowTeutonicSeries = False
                    End Select
                Next
            End If
        End If
        ' With no clientInfo, or no Groupings, the flag stays True and the node is removed.
        If bShowTeutonicSeries = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Vinyl - Teutonic Series" Or _
                    tree(i1).DisplayName = "Teutonic Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If
        ' suppress the Advantage in the tree
        For i1 As Integer = 0 To tree.Count - 1
            ' This node is removed for every client under either of its two display names. Only
            ' the first node matching either name is taken out.
            If tree(i1).DisplayName = "Interior Doors - Advantage Series" Or _
                tree(i1).DisplayName = "Advantage Series" Then
                tree.Remove(tree(i1))
                Exit For
            End If
        Next

        ' suppress the wood vivante in the tree if not allowed for that locale
        Dim bShowWoodVivanteSeries As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "VIVANTE"
                            bShowWoodVivanteSeries = False
                    End Select
                Next
            End If
        End If
        If bShowWoodVivanteSeries = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Wood - Vivante Exquisite Windows and Doors" Or _
                    tree(i1).DisplayName = "Vivante Exquisite Windows and Doors" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If



        ' suppress the Forgent in the tree if not allowed for that locale
        Dim bShowForgentSeries As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "FORGENT", "FPLUS"
                            bShowForgentSeries = False
                    End Select
                Next
            End If
        End If
        ' The security key clears the same flag as the groupings do. A user holding it keeps this
        ' series even when the client has none of the listed groupings.
        If Not LibraryObject Is Nothing Then
            If Not LibraryObject.UserObject Is Nothing Then
                If Not LibraryObject.UserObject.SecurityXML Is Nothing Then
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                        bShowForgentSeries = False
                    End If
                End If
            End If
        End If
        If bShowForgentSeries = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Vinyl - Forgent Series" Or _
                    tree(i1).DisplayName = "Forgent Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If

        ' suppress the vistaluxe in the tree if not allowed for that locale
        Dim bShowVistaLuxe As Boolean = True
        Dim bShowVistaLuxeAlum As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    ' The two flags are independent, and each grouping code clears only its own
                    ' flag.
                    Select Case clientGroup.IntegrationID
                        Case "VLAL"
                            bShowVistaLuxeAlum = False
                        Case "VISTA", "VLONLY"
                            bShowVistaLuxe = False
                    End Select
                Next
            End If
        End If
        ' The node is removed only when both flags are still True, which means the client has none
        ' of the three groupings. Any one of them keeps the node, and a child rule inside the
        ' later loop then decides which variant child survives.
        If bShowVistaLuxe = True And bShowVistaLuxeAlum = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Extruded Aluminum Clad - VistaLuxe Collection" Or _
                    tree(i1).DisplayName = "VistaLuxe Collection" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If

        ' suppress the ULTRA in the tree if not allowed for that locale
        Dim bShowULTRA As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                ' A client may carry several groupings. The loop visits all of them, and a single
                ' match is enough to keep the node.
                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "ULTRA"
                            bShowULTRA = False
                    End Select
                Next
            End If
        End If
        If bShowULTRA = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Ultra Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If

        ' suppress the HERITAGE in the tree if not allowed for that locale
        Dim bShowHERITAGE As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "HERITAGE"
                            bShowHERITAGE = False
                    End Select
                Next
            End If
        End If
        If bShowHERITAGE = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Heritage Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If

        ' suppress the CLASSIC in the tree if not allowed for that locale
        Dim bShowCLASSIC As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "CLASSIC"
                            bShowCLASSIC = False
                    End Select
                Next
            End If
        End If
        If bShowCLASSIC = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Classic Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If
        ' suppress the LATITUDE in the tree if not allowed for that locale
        Dim bShowLATITUDE As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "LATITUDE"
                            bShowLATITUDE = False
                    End Select
                Next
            End If
        End If
        If bShowLATITUDE = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Latitude Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If
        ' suppress the WINDQUEST in the tree if not allowed for that locale
        Dim bShowWINDQUEST As Boolean = True
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "WINDQUEST"
                            bShowWINDQUEST = False
                    End Select
                Next
            End If
        End If
        If bShowWINDQUEST = True Then
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName = "Windquest Series" Then
                    tree.Remove(tree(i1))
                    Exit For
                End If
            Next
        End If

        ' If on Ultra, suppress all other products
        Dim bUltraOnly As Boolean = False
        ' The Case value here is also one of the codes that kept an earlier series node. A client
        ' in this grouping therefore keeps that node and is then restricted further below.
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "FPLUS"
                            bUltraOnly = True
                    End Select
                Next
            End If
        End If
        If bUltraOnly = True Then
            ' Matches are collected first and removed afterwards, so the list is not changed while
            ' it is being indexed. The later "keep only" rules follow the same two-step form.
            Dim nodestoremove As New List(Of Data.NormalTreeNode)
            For i1 As Integer = 0 To tree.Count - 1
                ' A top-level node survives only if its name contains one of the three kept
                ' substrings; for example, a node whose name contains Parts stays. Contains is
                ' case-sensitive, so a name holding a kept word in different letter case is
                ' removed.
                If tree(i1).DisplayName.Contains("Forgent") = False And tree(i1).DisplayName.Contains("Ultra") = False And tree(i1).DisplayName.Contains("Parts") = False Then
                    nodestoremove.Add(CType(tree(i1), Data.NormalTreeNode))
                End If
            Next

            If nodestoremove.Count > 0 Then
                For Each ntn1 As Data.NormalTreeNode In nodestoremove
                    tree.Remove(ntn1)
                Next
            End If
        End If


        ' If on Latitude, suppress all other products name because of how it is used
        Dim bLatitudeOnly As Boolean = False
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then

                For Each clientGroup As ClientGrouping In clientInfo.Groupings
                    Select Case clientGroup.IntegrationID
                        Case "VINYL"
                            bLatitudeOnly = True
                    End Select
                Next
            End If
        End If
        If bLatitudeOnly = True Then
            Dim nodestoremove As New List(Of Data.NormalTreeNode)
            For i1 As Integer = 0 To tree.Count - 1
                ' Five substrings keep a node. Every other top-level node is removed, including
                ' any node this method never names elsewhere.
                If tree(i1).DisplayName.Contains("Latitude") = False And tree(i1).DisplayName.Contains("Windquest") = False And tree(i1).DisplayName.Contains("Teutonic") = False And tree(i1).DisplayName.Contains("Forgent") = False And tree(i1).DisplayName.Contains("Parts") = False Then
                    nodestoremove.Add(CType(tree(i1), Data.NormalTreeNode))
                End If
            Next

            If nodestoremove.Count > 0 Then
                For Each ntn1 As Data.NormalTreeNode In nodestoremove
                    tree.Remove(ntn1)
                Next
            End If
        End If

        ' If on only HERITAGE, suppress all other products name because of how it is used
        Dim bHERITAGEOnly As Boolean = False
        If bHERITAGEOnly = True Then
            Dim nodestoremove As New List(Of Data.NormalTreeNode)
            For i1 As Integer = 0 To tree.Count - 1
                If tree(i1).DisplayName.Contains("VistaLuxe") = False And tree(i1).DisplayName.Contains("Parts") = False Then
                    nodestoremove.Add(CType(tree(i1), Data.NormalTreeNode))
                End If
            Next

            If nodestoremove.Count > 0 Then
                For Each ntn1 As Data.NormalTreeNode In nodestoremove
                    tree.Remove(ntn1)
                Next
            End If
        End If

        If Not LibraryObject Is Nothing Then
            If Not LibraryObject.UserObject Is Nothing Then
                If Not LibraryObject.UserObject.SecurityXML Is Nothing Then
                    ' The search text includes the attribute and its value exactly. The same key
                    ' with another value, different quoting or different spacing does not trigger
                    ' this rule. Unlike the "only" rules above, this one removes the nodes that
                    ' contain any of the four substrings and keeps everything else.
                    If LibraryObject.UserObject.SecurityXML.Contains("<Milenix_WoodOnly value=""1""") Then
                        ' If on only Wood Windows and Doors, suppress all other products
                        Dim nodestoremove As New List(Of Data.NormalTreeNode)
                        For i1 As Integer = 0 To tree.Count - 1
                            If tree(i1).DisplayName.Contains("Latitude") = True Or tree(i1).DisplayName.Contains("Windquest") = True Or tree(i1).DisplayName.Contains("Teutonic") = True Or tree(i1).DisplayName.Contains("Forgent") = True Then
                                nodestoremove.Add(CType(tree(i1), Data.NormalTreeNode))
                            End If
                        Next

                        If nodestoremove.Count > 0 Then
                            For Each ntn1 As Data.NormalTreeNode In nodestoremove
                                tree.Remove(ntn1)
                            Next
                        End If
                    End If
                End If
            End If
        End If
        If Not LibraryObject Is Nothing Then
            If Not LibraryObject.UserObject Is Nothing Then
                If Not LibraryObject.UserObject.SecurityXML Is Nothing Then
                    ' Every top-level node is collected and removed, so a user holding this key
                    ' gets an empty top level. The child pass below then has nothing to visit.
                    If LibraryObject.UserObject.SecurityXML.Contains("<Milenix_ExtranetOnly value=""1""") Then
                        Dim nodestoremove As New List(Of Data.NormalTreeNode)
                        For i1 As Integer = 0 To tree.Count - 1
                            ' Each top-level item is cast to NormalTreeNode here and again in the
                            ' For Each further down. CType throws InvalidCastException for an item
                            ' of any other type.
                            nodestoremove.Add(CType(tree(i1), Data.NormalTreeNode))
                        Next

                        If nodestoremove.Count > 0 Then
                            For Each ntn1 As Data.NormalTreeNode In nodestoremove
                                tree.Remove(ntn1)
                            Next
                        End If
                    End If
                End If
            End If
        End If
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '   product sub nodes
        Dim NT As Data.NormalTreeNode


        ' Inside this loop only the Children of each node are changed, never tree itself, which
        ' lets For Each walk tree safely. Each block tests NT separately, so one node can be
        ' processed by several child rules in turn.
        For Each NT In tree

            ' All other stuff.
            If NT.DisplayName = "Aluminum Clad - Classic Series" Or _
                NT.DisplayName = "Classic Series" Then

                ' ### Does not support DisplayOnly Units primary line items
                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                ' Candidates are collected first and removed after the walk ends, so Children
                ' stays unchanged while it is being enumerated. Every child rule below uses the
                ' same two-step form.
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    If NTSub.DisplayName = "Single Hung" Or _
                        NTSub.DisplayName = "Single Hung Bay" Then
                        nodestoremove.Add(NTSub)
                    End If
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If

            End If
            If NT.DisplayName = "Extruded Aluminum Clad - Ultra Series" Or _
                NT.DisplayName = "Ultra Series" Or _
                NT.DisplayName = "Wood - Heritage Series" Or _
                NT.DisplayName = "Heritage Series" Then


                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    If NTSub.DisplayName = "Showroom Displays" Then
                        ' Showroom display children stay only when the mode is exactly one of the
                        ' two tested values. With no mode setting they are removed.
                        If DevMode = False And TestMode = False Then
                            nodestoremove.Add(NTSub)
                        End If
                    End If
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If
            End If
            If NT.DisplayName = "Vinyl - Windquest Series" Or _
                NT.DisplayName = "Windquest Series" Then


                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    If NTSub.DisplayName = "Sliding Door Transom" Then
                        nodestoremove.Add(NTSub)
                    End If
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If
            End If

            ' This flag is worked out again for every top-level node. Nothing in this loop changes
            ' clientInfo, so it gives the same answer each time.
            Dim bShowFPLUSSeries As Boolean = False
            If Not clientInfo Is Nothing Then
                If Not clientInfo.Groupings Is Nothing Then

                    For Each clientGroup As ClientGrouping In clientInfo.Groupings
                        Select Case clientGroup.IntegrationID
                            Case "FPLUS"
                                bShowFPLUSSeries = True
                        End Select
                    Next
                End If
            End If
            If bShowFPLUSSeries = True Then
                ' The empty Case branches form the keep list. The eight listed door types match a
                ' branch and nothing happens to them, while any other child, such as a window
                ' type, reaches Case Else and is removed. Only nodes with one of the two display
                ' names in the outer Case are affected.
                Select Case NT.DisplayName
                    Case "Extruded Aluminum Clad - Ultra Series", "Ultra Series"
                        Dim nodestoremove As New List(Of Data.NormalTreeNode)
                        For Each NTSub As Data.NormalTreeNode In NT.Children
                            Select Case NTSub.DisplayName
                                Case "Exterior Swinging Door"
                                Case "Commercial Swinging Door"
                                Case "Swinging Door Transom"
                                Case "Sliding Door"
                                Case "Sliding Door Transom"
                                Case "Multi Slide Door"
                                Case "Lift and Slide Door"
                                Case "Folding Door"
                                Case Else
                                    nodestoremove.Add(NTSub)
                            End Select
                        Next

                        If nodestoremove.Count > 0 Then
                            For Each ntn1 As Data.NormalTreeNode In nodestoremove
                                NT.Children.Remove(ntn1)
                            Next
                        End If
                End Select
            End If

            ' Both flags still hold the values set before the loop. If this node survived the
            ' earlier both-flags test, at least one flag is False. With no alum grouping, the
            ' other grouping must be present, so the AL child is removed. With the alum grouping
            ' but not the other, the WD child is removed. With both groupings present, both
            ' children stay.
            If NT.DisplayName = "Extruded Aluminum Clad - VistaLuxe Collection" Or _
                NT.DisplayName = "VistaLuxe Collection" Then
                ' If viewing as a wood project, suppress the alum clad version
                If bShowVistaLuxeAlum = True Then
                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName = "VistaLuxe AL" Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                ElseIf bShowVistaLuxe = True Then
                    ' If viewing as a alum clad project, suppress the wood clad version
                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName = "VistaLuxe WD" Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                End If
            End If

            ' Hide the sliding windows on Heritage unless a listed user works in dev mode
            If Not UserObject Is Nothing AndAlso Not UserObject.UserName Is Nothing AndAlso _
                (Not (UserObject.UserName = "user1" Or _
                      UserObject.UserName = "user2" Or _
                      UserObject.UserName = "user3" Or _
                      UserObject.UserName = "user4" Or _
                      UserObject.UserName = "user5" Or _
                      UserObject.UserName = "user6@company.example" Or _
                      UserObject.UserName = "user7@company.example") Or DevMode = False) AndAlso _
                (NT.DisplayName = "Wood - Heritage Series" Or _
                NT.DisplayName = "Heritage Series") Then
                ' The guarding condition removes these four sliding children unless the user name
                ' is on the fixed list and the mode is exactly dev. A listed user outside dev mode
                ' loses them, and so does an unlisted user in dev mode. A Nothing user object or
                ' UserName makes the AndAlso chain False, so the children stay.
                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    Select Case NTSub.DisplayName
                        Case "Single Sliding Window", "Quad Sliding Window", "Other Single Sliding Window", "Other Quad Sliding Window"
                            nodestoremove.Add(NTSub)
                    End Select
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If
            End If

            If NT.DisplayName = "Wood - Vivante Exquisite Windows and Doors" Or _
                NT.DisplayName = "Vivante Exquisite Windows and Doors" Then
                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    ' The two lists differ only in the lift-and-slide door entry, which appears
                    ' only in the non-dev list. In dev mode that one child stays; in any other
                    ' mode it is removed along with the rest.
                    If DevMode = True Then
                        Select Case NTSub.DisplayName
                            Case "Double Hung", "Single Hung", "Inswing Casement", "Inswing French Casement", "Inswing Casement Picture", "Inswing Casement Transom", "Double/Single Hung Studio", "Double/Single Hung Transom", "Swinging Door Transom", "Sliding Door", "Sliding Door Transom", "Lift and Slide Door Transom", "Folding Door", "Awnings", "Tilt-Turn"
                                nodestoremove.Add(NTSub)
                        End Select
                    Else
                        Select Case NTSub.DisplayName
                            Case "Double Hung", "Single Hung", "Inswing Casement", "Inswing French Casement", "Inswing Casement Picture", "Inswing Casement Transom", "Double/Single Hung Studio", "Double/Single Hung Transom", "Swinging Door Transom", "Sliding Door", "Sliding Door Transom", "Lift and Slide Door", "Lift and Slide Door Transom", "Folding Door", "Awnings", "Tilt-Turn"
                                nodestoremove.Add(NTSub)
                        End Select
                    End If
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If
            End If


            ' bIsAdmin comes from the internal-options authorization check made once at the top.
            ' Non-admins lose just this one child, and only under the node named exactly Parts.
            If bIsAdmin = False Then
                If NT.DisplayName = "Parts" Then
                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName = "Panel Insert" Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                End If
            End If

            ' If this user is not an internal user:
            If Not UserObject Is Nothing Then
                ' Or joins the admin-and-mode test to the name test, so the child is kept only
                ' when all three hold: the user is an admin, the mode is dev, and the user name
                ' equals the single literal. For example, an admin in dev mode with any other name
                ' still loses it, and so does that user outside dev mode.
                If ((bIsAdmin = False OrElse DevMode = False) Or UserObject.UserName <> "user5int") AndAlso (NT.DisplayName = "Vinyl - Latitude Series" Or NT.DisplayName = "Vinyl - Windquest Series" Or _
                                                                 NT.DisplayName = "Latitude Series" Or NT.DisplayName = "Windquest Series" Or _
                                                                 NT.DisplayName = "Wood - Heritage Series" Or _
                                                                 NT.DisplayName = "Aluminum Clad - Classic Series" Or _
                                                                 NT.DisplayName = "Heritage Series" Or NT.DisplayName = "Classic Series" Or _
                                                                 NT.DisplayName = "Extruded Aluminum Clad - Ultra Series" Or _
                                                                 NT.DisplayName = "Vinyl - Teutonic Series" Or NT.DisplayName = "Ultra Series" Or NT.DisplayName = "Teutonic Series" Or _
                                                                 NT.DisplayName = "Extruded Aluminum Clad - VistaLuxe Collection" Or NT.DisplayName = "Wood - Vivante Exquisite Windows and Doors" Or _
                                                                 NT.DisplayName = "VistaLuxe Collection" Or NT.DisplayName = "Vivante Exquisite Windows and Doors") Then

                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName = "Lineal/Bulk Parts" Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                End If
            End If
            If Not UserObject Is Nothing Then
                ' This uses the same condition and node list as the previous rule, applied to a
                ' different child name. The two lists are separate copies, so editing one does not
                ' change the other.
                If ((bIsAdmin = False OrElse DevMode = False) Or UserObject.UserName <> "user5int") AndAlso (NT.DisplayName = "Vinyl - Latitude Series" Or NT.DisplayName = "Vinyl - Windquest Series" Or _
                                                                 NT.DisplayName = "Latitude Series" Or NT.DisplayName = "Windquest Series" Or _
                                                                 NT.DisplayName = "Wood - Heritage Series" Or _
                                                                 NT.DisplayName = "Aluminum Clad - Classic Series" Or _
                                                                 NT.DisplayName = "Heritage Series" Or NT.DisplayName = "Classic Series" Or _
                                                                 NT.DisplayName = "Extruded Aluminum Clad - Ultra Series" Or _
                                                                 NT.DisplayName = "Vinyl - Teutonic Series" Or NT.DisplayName = "Ultra Series" Or NT.DisplayName = "Teutonic Series" Or _
                                                                 NT.DisplayName = "Extruded Aluminum Clad - VistaLuxe Collection" Or NT.DisplayName = "Wood - Vivante Exquisite Windows and Doors" Or _
                                                                 NT.DisplayName = "VistaLuxe Collection" Or NT.DisplayName = "Vivante Exquisite Windows and Doors") Then

                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName = "Component Parts" Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                End If
            End If
            ' If this user is not an internal user:
            If Not UserObject Is Nothing Then
                ' This has the same shape with three accepted user names. Its node list leaves out
                ' four names found in the previous list, so nodes with those names keep their
                ' quick-mull children for every user.
                If ((bIsAdmin = False OrElse DevMode = False) Or Not (UserObject.UserName = "user1" Or UserObject.UserName = "user8" Or UserObject.UserName = "user9@company.example")) AndAlso (NT.DisplayName = "Wood - Heritage Series" Or _
                   NT.DisplayName = "Aluminum Clad - Classic Series" Or _
                   NT.DisplayName = "Heritage Series" Or NT.DisplayName = "Classic Series" Or _
                   NT.DisplayName = "Extruded Aluminum Clad - Ultra Series" Or NT.DisplayName = "Vinyl - Latitude Series" Or NT.DisplayName = "Vinyl - Windquest Series" Or NT.DisplayName = "Wood - Vivante Exquisite Windows and Doors" Or _
                   NT.DisplayName = "Ultra Series" Or NT.DisplayName = "Latitude Series" Or NT.DisplayName = "Windquest Series" Or NT.DisplayName = "Vivante Exquisite Windows and Doors") Then

                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        ' A child is removed when its name contains the quick mulls phrase but
                        ' neither of the two unit words. For example, a name with the phrase plus
                        ' the casement word stays, while a name with the phrase alone is removed.
                        If NTSub.DisplayName.Contains("Quick Mulls") = True And _
                                    NTSub.DisplayName.Contains("Casement") = False And _
                                    NTSub.DisplayName.Contains("Double Hung") = False Then

                            nodestoremove.Add(NTSub)

                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If
                End If
            End If

            ' TEMPORARY FIX SUPPRESS FPLUS
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Hack to hide the primary units on the Teutonic

            ' suppress the FPlus in the tree if not allowed for certain locales
            Dim bShowFPlus As Boolean = True
            ' bShowFPlus ends False for a client in the listed grouping, and also for any admin.
            ' The admin exception needs only a user object, not a user name.
            If Not clientInfo Is Nothing Then
                If Not clientInfo.Groupings Is Nothing Then

                    For Each clientGroup As ClientGrouping In clientInfo.Groupings
                        Select Case clientGroup.IntegrationID
                            Case "4500SP"
                                bShowFPlus = False

                        End Select
                    Next
                End If
            End If
            ' Exception for internal users
            If Not UserObject Is Nothing Then
                If bIsAdmin = True Then
                    bShowFPlus = False
                End If
            End If
            ' While the flag is still True, every node whose name contains the series phrase loses
            ' each child whose name contains the sliding-door phrase, matched as a substring.
            If bShowFPlus = True AndAlso NT.DisplayName.Contains("Teutonic Series") Then

                ' ### Does not support DisplayOnly Units primary line items
                Dim nodestoremove As New List(Of Data.NormalTreeNode)
                For Each NTSub As Data.NormalTreeNode In NT.Children
                    If NTSub.DisplayName.Contains("Sliding Door") Then
                        nodestoremove.Add(NTSub)
                    End If
                Next

                If nodestoremove.Count > 0 Then
                    For Each ntn1 As Data.NormalTreeNode In nodestoremove
                        NT.Children.Remove(ntn1)
                    Next
                End If

            End If
            ' TEMPORARY FIX SUPPRESS FPLUS
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Hack to hide the primary units on the Teutonic

            ' suppress the FPlus in the tree if not allowed for certain locales
            ' TEMPORARY FIX FPLUS unhidden
            Dim bShowNonFPlus As Boolean = False
            If Not clientInfo Is Nothing Then
                If Not clientInfo.Groupings Is Nothing Then

                    For Each clientGroup As ClientGrouping In clientInfo.Groupings
                        Select Case clientGroup.IntegrationID
                            Case "4500NONSP"
                                ' Admin status is tested inside the grouping loop, so an admin
                                ' never sets this flag, even when the grouping is present.
                                If bIsAdmin = False Then
                                    bShowNonFPlus = True
                                End If
                        End Select
                    Next
                End If
            End If

            ' When the flag is set, this rule does the opposite of the previous one: for the same
            ' nodes, only children whose names contain the sliding-door phrase are kept.
            If bShowNonFPlus = True Then
                If NT.DisplayName.Contains("Teutonic Series") Then

                    ' ### Does not support DisplayOnly Units primary line items
                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName.Contains("Sliding Door") = False Then
                            nodestoremove.Add(NTSub)
                        End If
                    Next

                    If nodestoremove.Count > 0 Then
                        For Each ntn1 As Data.NormalTreeNode In nodestoremove
                            NT.Children.Remove(ntn1)
                        Next
                    End If

                End If
            End If

            ' FPLUS
            ' ### Does not support DisplayOnly Units primary line items
            If bIsAdmin = False Then
                ' For non-admins, this looks under each child whose name contains the direct-set
                ' phrase and removes the grandchildren whose names contain the replacement word.
                ' It is the only rule that reaches below the first child level.
                If NT.DisplayName.Contains("Forgent Series") Then


                    Dim nodestoremove As New List(Of Data.NormalTreeNode)
                    For Each NTSub As Data.NormalTreeNode In NT.Children
                        If NTSub.DisplayName.Contains("Double Hung Direct Set") Then
                            ' Grandchildren are collected while NTSub.Children is being walked.
                            ' They are removed from NTSub.Children once that walk ends, using the
                            ' same two-step form as the child rules.
                            For Each NTSubSub As Data.NormalTreeNode In NTSub.Children
                                If NTSubSub.DisplayName.Contains("Replacement") Then
                                    nodestoremove.Add(NTSubSub)
                                End If
                            Next

                            If nodestoremove.Count > 0 Then
                                For Each ntn1 As Data.NormalTreeNode In nodestoremove
                                    NTSub.Children.Remove(ntn1)
                                Next
                            End If

                        End If
                    Next

                End If
            End If
        Next

        ' The base implementation always runs last and receives the already pruned list, even when
        ' it has been emptied. Its return value, not tree itself, is what the caller gets.
        Return MyBase.ModifyProductTree(tree, LowerWSID)

    End Function

End Class
