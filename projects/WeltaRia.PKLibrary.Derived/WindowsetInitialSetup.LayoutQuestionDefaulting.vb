''' <summary>
''' Builds lists of attribute values to remove from a product tree filter, and extends
''' layout-question defaulting by running the base logic and then inspecting each layout question by
''' backend name. ProductTreeFilter_BuildRemovalList maps the filter option to a group ID through
''' ProductTreeFilter_GetAttributeTableGroupID, then queries DataAccess.LookupAttribute under
''' several scopes derived from the client name, the user name and whether the user is internal,
''' gathering every hit into one array.
''' </summary>
Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting
    
    Public Overrides Sub LayoutQuestionDefaulting(ByVal windowset As AWindowset)
        MyBase.LayoutQuestionDefaulting(windowset)
        Dim q As Question
        For Each q In windowset.LayoutQuestions
            Select Case q.BackendName
                Case "Number Wide"
            End Select
        Next
    End Sub









    Public Enum ProductTreeFilter_Option
        WSID_Image = 0
        Tree_Node = 1
    End Enum

    ''' <summary>
    ''' Tree_Node gives "12" and WSID_Image gives "13"; any other value cast to the enum falls
    ''' through to "00".
    ''' </summary>
    Public Function ProductTreeFilter_GetAttributeTableGroupID(ByVal ListType As ProductTreeFilter_Option) As String
        Dim ListID As String
        ListID = "00"
        Select Case ListType
            Case ProductTreeFilter_Option.Tree_Node
                ListID = "12"
            Case ProductTreeFilter_Option.WSID_Image
                ListID = "13"
        End Select
        ProductTreeFilter_GetAttributeTableGroupID = ListID
    End Function

    Public Function ProductTreeFilter_BuildRemovalList(ByVal ListType As ProductTreeFilter_Option, ByVal LowerWSID As Integer) As String()
        Dim sClientName As String
        Dim sUserName As String
        Dim sBackEndID As String
        Dim sRemoveList() As String
        Dim bIsInternal As Boolean

        ' One unset slot is created up front so the first value found lands at index 0; with no
        ' hits the result still has length one.
        ReDim sRemoveList(0)
        sClientName = vbNullString
        sUserName = vbNullString
        If Me.clientInfo IsNot Nothing AndAlso Me.clientInfo.ClientName IsNot Nothing Then
            sClientName = Me.clientInfo.ClientName
        End If
        sUserName = vbNullString
        If Me.UserObject IsNot Nothing AndAlso Me.UserObject.UserName IsNot Nothing Then
            sUserName = Me.UserObject.UserName
        End If
        ' Internal users skip the "External All" and "Client External" scopes in cases 2 and 4.
        bIsInternal = CSSharedFunctions.IsUserAuthorized_InternalOptions(Me.UserObject)

        sBackEndID = ProductTreeFilter_GetAttributeTableGroupID(ListType)

        Dim lngCounter As Integer
        ' For example, an internal user with a client but no user name queries only "All" and
        ' "Client"; a case whose conditions fail leaves sType or sTypeName empty and is skipped.
        For lngCounter = 1 To 6
            Dim sType As String = vbNullString
            Dim sTypeName As String = vbNullString
            ' The attribute index restarts at 1 for each scope.
            Dim lngAttrib As Integer = 1
            Select Case lngCounter
                Case 1
                    sType = "All"
                    sTypeName = "All"
                Case 2
                    If bIsInternal = False Then
                        sType = "External All"
                        sTypeName = "All"
                    End If
                Case 3
                    If Len(sClientName) > 0 Then
                        sType = "Client"
                        sTypeName = sClientName
                    End If
                Case 4
                    If bIsInternal = False Then
                        sType = "Client External"
                        sTypeName = sClientName
                    End If
                Case 5
                    If Len(sClientName) > 0 AndAlso Len(sUserName) > 0 Then
                        sType = "Client User"
                        sTypeName = sClientName & " / " & sUserName
                    End If
                Case 6
                    If Len(sUserName) > 0 Then
                        sType = "User"
                        sTypeName = sUserName
                    End If
            End Select

            Dim blnDone As Boolean = False
            If Len(sType) > 0 AndAlso Len(sTypeName) > 0 Then
                ' Indices 1, 2, 3 and onward are looked up until one returns Nothing or an empty
                ' string, so the first gap ends that scope.
                While blnDone = False
                    Dim strRemoveThis As String = Nothing
                    strRemoveThis = Me.DataAccess.LookupAttribute(sType, sTypeName, lngAttrib, sBackEndID)
                    If strRemoveThis IsNot Nothing AndAlso Len(strRemoveThis) > 0 Then
                        'We need the first one in the list position 0
                        If Len(sRemoveList(UBound(sRemoveList))) > 0 Then
                            ReDim Preserve sRemoveList(UBound(sRemoveList) + 1)
                        End If
                        sRemoveList(UBound(sRemoveList)) = strRemoveThis
                    Else
                        blnDone = True
                    End If
                    lngAttrib = lngAttrib + 1
                End While
            Else
                blnDone = True
            End If
        Next

        ProductTreeFilter_BuildRemovalList = sRemoveList
    End Function


End Class
