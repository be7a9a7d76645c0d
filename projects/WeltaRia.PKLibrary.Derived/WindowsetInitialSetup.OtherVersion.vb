' Another version of members of WindowsetInitialSetup that its built pieces also hold: those are built, these are not (see README).
Partial Public Class WindowsetInitialSetup

    Public Overrides Sub WindowsetDimensionDefaulting(ByVal windowset As AWindowset)
        MyBase.WindowsetDimensionDefaulting(windowset)
        Dim d As Dimension
        For Each d In windowset.Dimensions
            Select Case d.BackendName
                Case "Overall Frame Width"
                Case "Overall Frame Height"
            End Select
        Next
        

    End Sub

    Public Overrides Sub WindowDimensionDefaulting(ByVal window As AWindow)
        MyBase.WindowDimensionDefaulting(window)
        Dim d As Dimension
        For Each d In window.Dimensions
            Select Case d.BackendName
                Case "Call Width"
                Case "Call Height"
                Case "Frame Width"
                Case "Frame Height"
            End Select
        Next
        
    End Sub

    ''' <summary>
    ''' For this catalog the base defaulting is skipped entirely and only the registered name is
    ''' filled. A window without a parent windowset gets no defaulting at all.
    ''' </summary>
    Public Overrides Sub WindowQuestionDefaulting(ByVal window As AWindow)
        If window IsNot Nothing AndAlso window.ParentWindowset IsNot Nothing Then
            If window.ParentWindowset.Name = "2011 Wood Price Catalog" Then
                If window.QuestionGroups("Registration") IsNot Nothing Then
                    If window.QuestionGroups("Registration").Questions("Registered Company or Name") IsNot Nothing AndAlso Me.clientInfo IsNot Nothing Then
                        window.QuestionGroups("Registration").Questions("Registered Company or Name").CurrentStringValue = Me.clientInfo.ClientName
                    End If
                End If
            Else
                MyBase.WindowQuestionDefaulting(window)
            End If
        End If
    End Sub

    Public Overrides Function IsInternalUser() As Boolean
        IsInternalUser = CSSharedFunctions.IsUserAuthorized_InternalOptions(Me.UserObject)
    End Function

    Public Overrides Sub BeforeWindowSetApplyLayoutChanges(ByVal windowset As WeltaRia.AWindowset)
        MyBase.BeforeWindowSetApplyLayoutChanges(windowset)
        Dim frontDoor As WeltaRia.ProductTypes
        Dim ctr As Integer
        Dim FSSidelite As WeltaRia.ProductTypes

        'PK205 - If there was a defaulting done in another source windowset we need to carry over the data to this target.
        Dim ht As System.Collections.Hashtable = windowset.PropertyBag
        If ht IsNot Nothing Then
            ' The key is prefixed with the target's ID, so each target windowset has its own
            ' entry.
            Dim strKey As String = windowset.ID.ToString & "Linked SourceWS by TargetWS for SyncWSData"
            ' The entry is removed after syncing so the deferred sync runs only once per parking.
            If ht.Contains(strKey) Then
                Dim sourceWSobj As Object = ht.Item(strKey)
                ' BeforeSyncWindowSetData stores an AWindowset under this key. Anything else
                ' stored under it would make this cast throw.
                Dim sourceWS As WeltaRia.AWindowset = CType(sourceWSobj, WeltaRia.AWindowset)
                'Defaulting was already done in the source.
                SyncWindowset(sourceWS, windowset)
                ht.Remove(strKey)
            End If
        End If

        'set the size of all the windows to 1 so we don't end up with issues on download when
        'a window has a width of 0. 
        For Each w As WeltaRia.Window In windowset.Windows

            'set the frontdoor product type based on the first entry found that isn't 
            'a sidelite or transom.  (FSsidelite = 39, transom = 34)
            If w.ProductType <> ProductTypes.FrontDoorSidelites AndAlso w.ProductType <> ProductTypes.FrontDoorTransomWindow Then
                ' Each matching window overwrites frontDoor, so it ends as the type of the last
                ' window that is neither sidelite nor transom. If there is none, it keeps the
                ' enum's default value. FSSidelite is handled the same way.
                frontDoor = w.ProductType
            Else
                FSSidelite = w.ProductType
            End If
            w.Width = 1
            w.Height = 1
        Next

        'set the product type of all the windows to the product type determined by the 
        'initial configuration and the sidelite location answer
        If windowset.ProductConfiguration = ProductConfigurations.FrontDoorSidelites AndAlso Not IsNothing(windowset.LayoutQuestions.Item("Sidelite Location")) Then
            If windowset.LayoutQuestions.Item("Sidelite Location").CurrentAnswerBackendName = "Right" Then
                For ctr = 0 To windowset.Windows.Count - 1
                    If ctr = 0 Then
                        windowset.Windows(ctr).ProductType = frontDoor
                    Else
                        windowset.Windows(ctr).ProductType = FSSidelite
                    End If
                Next
            Else

                For ctr = 0 To windowset.Windows.Count - 1
                    If ctr <> 0 Then
                        windowset.Windows(ctr).ProductType = frontDoor
                    Else
                        windowset.Windows(ctr).ProductType = FSSidelite
                    End If
                Next
            End If
        End If

    End Sub

    Public Overrides Function ModifyProductTree(ByVal tree As WeltaRia.Data.TreeNodeList, ByVal LowerWSID As Integer) As WeltaRia.Data.TreeNodeList
        'Modify the tree to contain only those products accessible to the user and client that is
        'loading the library.


        'get the version number
        Dim cfg As String
        cfg = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Config)
        Dim bIsDevVersion As Boolean = False
        Dim bIsTestVersion As Boolean = False

        If cfg IsNot Nothing AndAlso cfg = "Dev" Then
            bIsDevVersion = True
        End If

        If cfg IsNot Nothing AndAlso cfg = "Test" Then
            bIsTestVersion = True
        End If

        Dim bIsFldSvcClient As Boolean = False

        'if the client is not a field service client remove the field service product line from the list
        If Me.LibraryObject IsNot Nothing AndAlso Me.LibraryObject.Quote IsNot Nothing Then
            ' Only ServicesForOtherBranches quotes keep the Field Service node. A missing library
            ' object or quote counts as not field service.
            If Me.LibraryObject.Quote.ChildType = CommonLibrary.Quotation.ChildQuoteTypes.ServicesForOtherBranches Then
                bIsFldSvcClient = True
            End If
        End If


        If Me.LibraryObject IsNot Nothing AndAlso Me.LibraryObject.UserObject IsNot Nothing AndAlso Me.LibraryObject.UserObject.SecurityXML IsNot Nothing Then

            ' This is a plain substring match, so the flag is found only when the text appears
            ' exactly as written, with value="1" straight after the element name.
            If Me.LibraryObject.UserObject.SecurityXML.Contains("<Milenix_ExtranetOnly value=""1""") Then
                Dim al As New List(Of Data.NormalTreeNode)
                Dim intLoop As Integer
                ' The nodes are copied out first because removing by index while counting up would
                ' shift later nodes and skip them. Every node is cast to NormalTreeNode, and the
                ' cast throws for any other node type.
                For intLoop = 0 To tree.Count - 1
                    al.Add(CType(tree.Item(intLoop), Data.NormalTreeNode))
                Next

                If al.Count > 0 Then
                    Dim vFld As Data.TreeNode
                    For Each vFld In al
                        tree.Remove(vFld)
                    Next
                End If
            End If
        End If

        If bIsFldSvcClient = False Then
            Dim intLoop As Integer
            For intLoop = 0 To tree.Count - 1
                If tree.Item(intLoop).DisplayName = "Field Service" Then
                    tree.Remove(tree.Item(intLoop))
                    ' The loop bound was fixed before the removal, so going on would index past
                    ' the shrunken list. Only the first "Field Service" node is removed.
                    Exit For
                End If
            Next
        End If

        ModifyProductTree = MyBase.ModifyProductTree(tree, LowerWSID)
    End Function

    ''' <summary>
    ''' Despite the wording below, wss collects IDs to remove. Each block adds IDs, and duplicates
    ''' are harmless because the membership test stops at the first hit.
    ''' </summary>
    Public Overrides Function ModifyWindowSetImagesList(ByVal wsImages As WeltaRia.Data.WindowSetImagesList, ByVal LowerWSID As Integer) As WeltaRia.Data.WindowSetImagesList

        Dim bIsDevVersion As Boolean = False
        Dim bIsTestVersion As Boolean = False

        'get the version number
        Dim cfg As String
        cfg = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Config)

        If cfg IsNot Nothing AndAlso cfg = "Dev" Then
            bIsDevVersion = True
        End If

        If cfg IsNot Nothing AndAlso cfg = "Test" Then
            bIsTestVersion = True
        End If

        'Get a list of windowsets that this user is allowed to access
        Dim list As System.Collections.ArrayList = CType(Me.DataAccess.GetAllWindowsets, System.Collections.ArrayList)

        'Build a list of windowsets that should be allowed to be loaded, based 
        'on the user's client and user. Start with all windowset ids and remove those
        'that should not be loaded based on the client and user settings. 
        Dim wss As New System.Collections.ArrayList

        For Each ws As WeltaRia.Data.WindowSetInfo In list
            'now check for other settings to determine if this windowset is allowed
            Dim bIsInternal As Boolean = CSSharedFunctions.IsUserAuthorized_InternalOptions(Me.UserObject)
            ' Outside Dev and Test these IDs are always removed. ID 25 is removed here only for
            ' clients without a VISTA grouping.
            If Not (bIsDevVersion Or bIsTestVersion) Then
                Select Case ws.WindowSetID
                    Case 8, 9, 14, 19, 20, 28, 17
                        wss.Add(ws.WindowSetID)
                    Case 25
                        'make the client version windowset available only to Vista clients
                        Dim blnall As Boolean = True

                        If Me.clientInfo IsNot Nothing AndAlso Me.clientInfo.Groupings IsNot Nothing Then
                            For Each g As CommonLibrary.ClientGrouping In Me.clientInfo.Groupings
                                Select Case g.IntegrationID
                                    Case "VISTA"
                                        blnall = False
                                End Select
                            Next
                        End If
                        If blnall = True Then
                            wss.Add(ws.WindowSetID)
                        End If
                End Select
            End If

            'remove flagged windowsets here
            If Not bIsInternal Then
                Select Case ws.WindowSetID
                    Case 17, 18, 22, 23, 26, 29
                        wss.Add(ws.WindowSetID)
                End Select
            End If

            If Me.LibraryObject IsNot Nothing AndAlso Me.LibraryObject.UserObject IsNot Nothing AndAlso Me.LibraryObject.UserObject.SecurityXML IsNot Nothing Then
                If Not Me.LibraryObject.UserObject.SecurityXML.Contains("<Milenix_CanUseRMA value=""1""") Then
                    Select Case ws.WindowSetID
                        Case 30 'remove the RMA from the list since it's not authorized

                            wss.Add(ws.WindowSetID)
                    End Select
                End If
            End If

            If Me.LibraryObject IsNot Nothing AndAlso Me.LibraryObject.Quote IsNot Nothing Then
                If Not ((Me.LibraryObject.Quote.ChildType = CommonLibrary.Quotation.ChildQuoteTypes.MCLI) Or (Me.LibraryObject.Quote.ChildType = CommonLibrary.Quotation.ChildQuoteTypes.Retail) Or (Me.LibraryObject.Quote.ChildType = CommonLibrary.Quotation.ChildQuoteTypes.ServicesForOtherBranches)) Then
                    'remove CDR from the list if not an MCLI client
                    Select Case ws.WindowSetID
                        ' ID 30 is also removed when the RMA flag is missing. Either condition
                        ' alone removes it.
                        Case 30 'remove the CDR from the list since it's not authorized
                            If Not bIsDevVersion Then wss.Add(ws.WindowSetID)
                    End Select
                End If

            End If

            'remove the pricing only additions windowsets here
            Select Case ws.WindowSetID
                ' These IDs are removed in every configuration and for every user.
                Case 1, 3, 12, 16, 25 'PR list, ALS, Classic, Unclad, 2011 Hinge Price Catalog
                    wss.Add(ws.WindowSetID)
            End Select

            If Me.LibraryObject IsNot Nothing AndAlso Me.LibraryObject.UserObject IsNot Nothing AndAlso Me.LibraryObject.UserObject.SecurityXML IsNot Nothing Then
                'if user does not have access to the BCDR remove the BCDR from the list of windowsets
                If Not Me.LibraryObject.UserObject.SecurityXML.Contains("<Milenix_CanCreateCDRs value=""1""") Then
                    Select Case ws.WindowSetID
                        Case 19 'remove the BCDR from the list since it's not authorized
                            wss.Add(ws.WindowSetID)
                    End Select
                End If
            End If

            ' ID 33 is shown only in Dev and Test.
            If Not bIsDevVersion And Not bIsTestVersion Then
                Select Case ws.WindowSetID
                    Case 33
                        wss.Add(ws.WindowSetID)
                End Select
            End If
        Next

        'remove the windowset images from the list. 
        Dim wsReturnList As New System.Collections.ArrayList
        Dim iw As Integer
        Dim wsi As Data.WindowSetImages
        ' Matches are collected first and removed in a second pass, so wsImages is not changed
        ' while it is being enumerated.
        For Each wsi In wsImages
            'remove all ids from the storage list that aren't allowed
            'removed items should not get into wsReturnList
            For Each iw In wss
                If iw = wsi.WindowSetID Then
                    wsReturnList.Add(wsi)
                    Exit For
                End If
            Next
        Next

        'now remove any item from the wsreturnlist from the windowsetimageslist
        For Each wsi In wsReturnList
            wsImages.Remove(wsi)
        Next

        Return MyBase.ModifyWindowSetImagesList(wsImages, LowerWSID)
    End Function

    ''' <summary>
    ''' When the target has no windows yet, syncing is deferred. The source is parked in the
    ''' target's property bag under a per-target key. BeforeWindowSetApplyLayoutChanges later reads
    ''' it, syncs and removes it. The key text here and there must stay identical.
    ''' </summary>
    Public Overrides Sub BeforeSyncWindowSetData(ByVal Params As WeltaRia.SyncWindowSetDataParameters)
        MyBase.BeforeSyncWindowSetData(Params)

        'if the target windowset has no windows use the property bag to 
        'do the defaulting differently during downloads. 
        If Params.TargetWindowset.Windows.Count = 0 Then
            Dim ht As System.Collections.Hashtable = Params.TargetWindowset.PropertyBag
            'add the source windowset to the target property bag
            If ht IsNot Nothing Then
                Dim strKey As String = Params.TargetWindowset.ID.ToString & "Linked SourceWS by TargetWS for SyncWSData"
                ' If a source is already parked for this target, the first one is kept.
                ' Hashtable.Add would throw on a duplicate key.
                If Not ht.Contains(strKey) Then
                    Dim sourceWS As WeltaRia.AWindowset = Params.SourceWindowset
                    ht.Add(strKey, sourceWS)
                End If
            End If
        Else
            SyncWindowset(Params.SourceWindowset, Params.TargetWindowset)
        End If

    End Sub

    ''' <summary>
    ''' For each helper, the value comes from the first source window holding a non-empty one. It is
    ''' written only into target windows whose helper is still empty, so target values already set
    ''' are kept.
    ''' </summary>
    Private Sub SyncWindowset(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal TargetWindowset As WeltaRia.AWindowset)
        If SourceWindowset Is Nothing Or TargetWindowset Is Nothing Then Exit Sub

        'PK205 - If there was a download of 205 line in another source windowsets we need to defaulted the same data when that windowset gets interacted.
        Dim DynamicDefaultinVersion As String = ""
        For Each W As WeltaRia.AWindow In SourceWindowset.Windows
            Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
            If qgWindowComments IsNot Nothing Then
                Dim Q As WeltaRia.Question = qgWindowComments.Questions("Dynamic Defaulting Helper 2")
                If Q IsNot Nothing AndAlso Q.CurrentStringValue <> "" Then
                    DynamicDefaultinVersion = Q.CurrentStringValue
                    Exit For
                End If

            End If
        Next
        If DynamicDefaultinVersion <> "" Then
            'If the Source Windowset have set the Source of Dynamic Defaulting, then set the Target Windowset with same value.
            For Each W As WeltaRia.AWindow In TargetWindowset.Windows
                Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
                If qgWindowComments IsNot Nothing Then
                    Dim Q As WeltaRia.Question = qgWindowComments.Questions("Dynamic Defaulting Helper 2")
                    If Q IsNot Nothing AndAlso Q.CurrentStringValue = "" Then
                        Q.CurrentStringValue = DynamicDefaultinVersion
                    End If

                End If
            Next
        End If
        DynamicDefaultinVersion = ""
        For Each W As WeltaRia.AWindow In SourceWindowset.Windows
            Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
            If qgWindowComments IsNot Nothing Then
                Dim Q As WeltaRia.Question = qgWindowComments.Questions("Dynamic Defaulting Helper")
                If Q IsNot Nothing AndAlso Q.CurrentStringValue <> "" Then
                    DynamicDefaultinVersion = Q.CurrentStringValue
                    Exit For
                End If

            End If
        Next
        If DynamicDefaultinVersion <> "" Then
            'If the Source Windowset have set the Source of Dynamic Defaulting, then set the Target Windowset with same value.
            For Each W As WeltaRia.AWindow In TargetWindowset.Windows
                Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
                If qgWindowComments IsNot Nothing Then
                    Dim Q As WeltaRia.Question = qgWindowComments.Questions("Dynamic Defaulting Helper")
                    If Q IsNot Nothing AndAlso Q.CurrentStringValue = "" Then
                        Q.CurrentStringValue = DynamicDefaultinVersion
                    End If

                End If
            Next
        End If
        DynamicDefaultinVersion = ""
        For Each W As WeltaRia.AWindow In SourceWindowset.Windows
            Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
            If qgWindowComments IsNot Nothing Then
                Dim Q As WeltaRia.Question = qgWindowComments.Questions("Translate Helper")
                If Q IsNot Nothing AndAlso Q.CurrentStringValue <> "" Then
                    DynamicDefaultinVersion = Q.CurrentStringValue
                    Exit For
                End If

            End If
        Next
        If DynamicDefaultinVersion <> "" Then
            'If the Source Windowset have set the Source of Dynamic Defaulting, then set the Target Windowset with same value.
            For Each W As WeltaRia.AWindow In TargetWindowset.Windows
                Dim qgWindowComments As WeltaRia.QuestionGroup = W.QuestionGroups.Item("Estimate Form")
                If qgWindowComments IsNot Nothing Then
                    Dim Q As WeltaRia.Question = qgWindowComments.Questions("Translate Helper")
                    If Q IsNot Nothing AndAlso Q.CurrentStringValue = "" Then
                        Q.CurrentStringValue = DynamicDefaultinVersion
                    End If

                End If
            Next
        End If
        'Sync the AnsweredBy values from the Source Windowset to Target Windowset.
        For Each WindowS As WeltaRia.AWindow In SourceWindowset.Windows
            ' Only AnsweredBy is copied here, never the answer value. Every source window is
            ' applied to every target window with a matching group and question. Each pass can
            ' only move the target earlier in the ranking, so for listed values the result is the
            ' earliest rank seen, whatever order the source windows come in.
            For Each QG As WeltaRia.QuestionGroup In WindowS.QuestionGroups
                For Each Q As WeltaRia.Question In QG.Questions
                    For Each WindowT As WeltaRia.AWindow In TargetWindowset.Windows
                        If WindowT.QuestionGroups.Item(QG.BackendName) IsNot Nothing Then
                            If WindowT.QuestionGroups.Item(QG.BackendName).Questions.Item(Q.BackendName) IsNot Nothing Then
                                Dim TargetQ As WeltaRia.Question = WindowT.QuestionGroups.Item(QG.BackendName).Questions.Item(Q.BackendName)
                                Dim AnsweredByON As Boolean = False
                                ' The nested cases rank answer sources in this order: NotAnswered,
                                ' Catalog, UserSelection, Calculation, DoorStock, WindowGroup,
                                ' Clear. The target takes the source's AnsweredBy only when the
                                ' target's value ranks later or is not listed. For example, a
                                ' Catalog source moves a UserSelection target to Catalog, but a
                                ' UserSelection source leaves a Catalog target alone. A source
                                ' value outside the list changes nothing.
                                Select Case Q.AnsweredBy
                                    Case AnsweredBy.NotAnswered
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.Catalog
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.UserSelection
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case AnsweredBy.UserSelection
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.Calculation
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case AnsweredBy.UserSelection
                                            Case AnsweredBy.Calculation
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.DoorStock
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case AnsweredBy.UserSelection
                                            Case AnsweredBy.Calculation
                                            Case AnsweredBy.DoorStock
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.WindowGroup
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case AnsweredBy.UserSelection
                                            Case AnsweredBy.Calculation
                                            Case AnsweredBy.DoorStock
                                            Case AnsweredBy.WindowGroup
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                    Case AnsweredBy.Clear
                                        Select Case TargetQ.AnsweredBy
                                            Case AnsweredBy.NotAnswered
                                            Case AnsweredBy.Catalog
                                            Case AnsweredBy.UserSelection
                                            Case AnsweredBy.Calculation
                                            Case AnsweredBy.DoorStock
                                            Case AnsweredBy.WindowGroup
                                            Case AnsweredBy.Clear
                                            Case Else
                                                AnsweredByON = True
                                        End Select
                                End Select
                                If AnsweredByON Then
                                    WindowT.QuestionGroups.Item(QG.BackendName).Questions.Item(Q.BackendName).AnsweredBy = Q.AnsweredBy
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        Next
        ' This flag is set after every sync and added once per target ID, since Add would throw on
        ' an existing key.
        Dim ht As System.Collections.Hashtable = TargetWindowset.PropertyBag
        If ht IsNot Nothing Then
            Dim strKey2 As String = TargetWindowset.ID.ToString & " User Triggered PK205 SyncWindowset"
            If Not ht.Contains(strKey2) Then
                Dim val As Boolean = True
                ht.Add(strKey2, val)
            End If
        End If
    End Sub



    Public Overrides Function LoadWindowPKSerialization(ByVal window As AWindow, ByVal windownode As System.Xml.XmlNode) As String
        Dim q As QuestionGroup

        q = window.QuestionGroups("Estimate Form")
        If q IsNot Nothing Then
            Dim srcver As Question, dsver As Question, trns As Question
            srcver = q.Questions("Dynamic Defaulting Helper")
            dsver = q.Questions("Dynamic Defaulting Helper 2")
            trns = q.Questions("Translate Helper")
            ' The helpers are filled only when empty, so saved values survive every reload. This
            ' block must run before the srcver block below. On a new item both are empty and dsver
            ' ends as "0". If srcver were stamped first, dsver would read something like
            ' "Test::0", which is not "Live", and store "-1".
            If dsver IsNot Nothing AndAlso dsver.CurrentStringValue = "" Then
                Dim pk121Compat As Boolean = False
                If windownode.OwnerDocument IsNot Nothing Then
                    ' The XPath is relative to the document node, so the root element must be
                    ' windowgroup. Only the exact text "-1" switches to the compatibility lookup.
                    Dim pkver As System.Xml.XmlNode = windownode.OwnerDocument.SelectSingleNode("windowgroup/@PKVersion")
                    If pkver IsNot Nothing AndAlso pkver.Value = "-1" Then
                        pk121Compat = True
                    End If
                End If

                If pk121Compat = True Then
                    'PK121 fix on PK2.5.12 - PK121 Compat Version Number 65
                    dsver.CurrentStringValue = CSSharedFunctions.PK_LookupAttribute(window, "60", "Current", "-", "-")
                Else
                    If srcver IsNot Nothing AndAlso srcver.CurrentStringValue <> "" Then
                        ' Split breaks on the whole "::" string. "Live::70" stores "70". "Test::5"
                        ' or "Live::abc" stores "-1". A value with no "::" leaves dsver empty, so
                        ' the fallback below gives "0".
                        Dim ar() As String = Split(srcver.CurrentStringValue, "::")
                        If ar.Length > 1 Then
                            'valid src from 121 compat layer

                            If CStr(ar(0)) = "Live" AndAlso IsNumeric(ar(1)) Then
                                'live versions
                                dsver.CurrentStringValue = CStr(CInt(ar(1)))
                            Else
                                dsver.CurrentStringValue = "-1"
                            End If
                        End If
                    End If
                End If

                ' After this line dsver is never empty. This covers a missing srcver, an empty
                ' srcver, a value without "::", and an empty lookup result.
                If dsver.CurrentStringValue = "" Then dsver.CurrentStringValue = "0"

            End If
            ' This stamps the config name plus "::0", for example "Test::0", or "Unknown::0" when
            ' the setting is Nothing.
            If srcver IsNot Nothing AndAlso srcver.CurrentStringValue = "" Then
                Dim v, cfg, ret As String
                cfg = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Config)
                If cfg Is Nothing Then cfg = "Unknown"
                v = cfg & "::"

                'Version Number History
                '60 for baseline PK212, lives on
                '50xx for early version of PK208
                '65 for PK208 compat layer to 121
                '70's PK208 changes

                ret = "0"

                v &= ret
                srcver.CurrentStringValue = v
            End If
            ' A missing translate value starts at "0", like the other helpers.
            If trns IsNot Nothing AndAlso trns.CurrentStringValue = "" Then
                trns.CurrentStringValue = "0"
            End If

        End If

        ' The base runs after the helpers are filled, so it sees the stamped values.
        LoadWindowPKSerialization = MyBase.LoadWindowPKSerialization(window, windownode)
    End Function

End Class
