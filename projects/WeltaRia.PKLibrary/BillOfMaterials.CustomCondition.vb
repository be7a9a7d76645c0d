' Customizes the generated bill-of-materials script by overriding its condition, value and
' post-calculation hooks. Condition and value lookups go through
' LibraryObject.RunPKLibraryClassFunction to shared library classes, passing the function name
' together with the window or common object taken from the parameter. CustomBOMValue asks a chain
' of library classes in a fixed order and stops at the first one whose answer is not "0". After
' the whole BOM is calculated, CSAfterBOMCalculated may mark shared tables stale under a writer
' lock, then closes the shared SQL connections. After each window's BOM,
' CSAfterWindowBOMCalculated runs a series of checks that decide whether window assemblies, the
' frame-sash geometry BOM and grille assemblies are created.
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    Dim bFilterBOM As Boolean = True
    ''' <summary>
    ''' Forwards the window exclusion check to the shared CustomCondition function with the function
    ''' name and the source window, and returns the library's answer unchanged.
    ''' </summary>
    Protected Overrides Function CustomCondition(FunctionName As String, Params As CustomWindowBOMExclusionConditionParam) As Boolean
        Return LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", New Object() {FunctionName, Params.SourceWindow})
    End Function

    ''' <summary>
    ''' The base assignment runs only for windows that have a multi-level BOM. For any other window
    ''' the call does nothing, so its parts receive no values here.
    ''' </summary>
    Public Overrides Sub AssignValueToParts(ByVal SourceWindow As WeltaRia.AWindow)
        If SourceWindow.MultiLevelBOM IsNot Nothing Then
            MyBase.AssignValueToParts(SourceWindow)
        End If
    End Sub

    ''' <summary>
    ''' Wrapping exclusions go to a separate shared function, CustomCondition_Common, which receives
    ''' the common object instead of a window.
    ''' </summary>
    Protected Overrides Function CustomCondition(FunctionName As String, Params As CustomWrappingBOMExclusionConditionParam) As Boolean
        Return LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition_Common", New Object() {FunctionName, Params.SourceCommon})
    End Function

    Protected Overrides Function CustomCondition(FunctionName As String, Params As CustomBOMValueConditionParam) As Boolean
        Dim AreCustomAttributesValid As Boolean
        Dim sourceWindow As WeltaRia.Window = Nothing
        With Params.Attributes
            If .ReferenceWindow IsNot Nothing Then
                sourceWindow = Params.Attributes.ReferenceWindow
            End If
        End With
        ' Without a reference window the library is not called. The Boolean default of False is
        ' returned, so the value condition fails.
        If sourceWindow IsNot Nothing Then
            AreCustomAttributesValid = LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", New Object() {FunctionName, sourceWindow})
        End If
        Return AreCustomAttributesValid
    End Function
    ''' <summary>
    ''' Asks up to six library classes in turn for a BOM value, using one shared argument array, and
    ''' returns the first answer that is not "0".
    ''' </summary>
    Protected Overrides Function CustomBOMValue(FunctionName As String, Params As CustomBOMValueParam) As String
        Dim sBOMValue As String
        Dim sourceWindow As WeltaRia.Window = Nothing
        If Params.Attributes.ReferenceWindow IsNot Nothing Then
            sourceWindow = Params.Attributes.ReferenceWindow
        End If
        ' "0" is the sentinel for no value supplied. The first call overwrites it, and each later
        ' call runs only while the sentinel is still in place.
        sBOMValue = "0"

        ' The same array is passed to every class, in the order source window, function name,
        ' parent assembly part ID, parent assembly ID. The source window may be Nothing, and each
        ' library function receives it that way.
        Dim Params4() = New Object() {sourceWindow, FunctionName, Params.Attributes.ParentAssemblyPartID, Params.Attributes.ParentAssemblyID}
        sBOMValue = LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CustomBOMValue_Hardware_Misc", Params4)
        ' Example: if the hardware class returns "0" and the frame-sash class returns "2.5", the
        ' glass, wrapping, routings and screens classes are skipped and "2.5" is returned. If
        ' every class returns "0", the result is "0".
        If sBOMValue = "0" Then
            sBOMValue = LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "CustomBOMValue_Frame_Sash", Params4)
        End If

        If sBOMValue = "0" Then
            sBOMValue = LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "CustomBOMValue_Glass", Params4)
        End If
        If sBOMValue = "0" Then
            sBOMValue = LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "CustomBOMValue_Wrapping", Params4)
        End If
        If sBOMValue = "0" Then
            sBOMValue = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "CustomBOMValue_Routings_AssemblyInstructions", Params4)
        End If

        If sBOMValue = "0" Then
            sBOMValue = LibraryObject.RunPKLibraryClassFunction(1030, "BillOfMaterials_Screens", "CustomBOMValue_Screens", Params4)
        End If

        Return sBOMValue
    End Function

    Public Overrides Sub CSAfterBOMCalculated()
        ' The base post-calculation step runs before the table refresh and the connection cleanup.
        MyBase.CSAfterBOMCalculated()
        Dim bUpdateStgAndProd As Boolean = False

        ' The table refresh is considered only when PKVersion is negative and the current user's
        ' name appears in lUsersOKToProcessTables. Otherwise bUpdateStgAndProd stays False.
        If DataAccess.PKVersion < 0 Then
            Dim lUsersOKToProcessTables As List(Of String) = New List(Of String)

            If lUsersOKToProcessTables.Count > 0 Then

                If UserObject IsNot Nothing AndAlso UserObject.UserName IsNot Nothing Then
                    Dim sUsername As String = UserObject.UserName
                    If lUsersOKToProcessTables.Contains(sUsername) Then
                        bUpdateStgAndProd = True
                    End If
                End If

            End If
        End If

        If bUpdateStgAndProd Then
            ' A timeout of -1 waits indefinitely for the writer lock, so readers of the shared
            ' lock cannot run while the tables are being marked stale. The Finally block releases
            ' the lock even when the error is rethrown.
            CSSharedFunctions.ED_ReadWriteLock.AcquireWriterLock(-1)
            Try
                CSSharedFunctions.ED_SetAllTablesToStale()
            Catch ex As Exception
                ' Any failure is wrapped in the standard library error, which carries the current
                ' method, and rethrown to the caller.
                Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
            Finally
                CSSharedFunctions.ED_ReadWriteLock.ReleaseWriterLock()
            End Try

        End If

        ' The connections are closed on every call, whether or not the tables were refreshed.
        CloseMilenixSqlConnections()

    End Sub

    ''' <summary>
    ''' Each shared connection in CommonConstants is checked and closed in its own Try block. An
    ''' exception while closing one is swallowed and does not stop the others, and connections that
    ''' are Nothing or already closed are skipped.
    ''' </summary>
    Private Sub CloseMilenixSqlConnections()

        Try
            If (CommonConstants.MilenixSqlConnection_SharePoint IsNot Nothing AndAlso _
                        CommonConstants.MilenixSqlConnection_SharePoint.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_SharePoint.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_ProQuote IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_ProQuote.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_ProQuote.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_ProQuote_FENMERO IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_ProQuote_FENMERO.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_ProQuote_FENMERO.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_Test_ProQuote IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_Test_ProQuote.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_Test_ProQuote.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_Live_ProQuote IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_Live_ProQuote.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_Live_ProQuote.Close()
            End If
        Catch
        End Try


        Try
            If (CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO IsNot Nothing AndAlso _
                    CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO.State <> ConnectionState.Closed) Then
                CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO.Close()
            End If
        Catch
        End Try


    End Sub
    Public Overrides Sub CSAfterWindowBOMCalculated(ByVal window As WeltaRia.AWindow)
        MyBase.CSAfterWindowBOMCalculated(window)

        Dim bPDLRunBOM As Boolean = CSSharedFunctions.CC_RunBOM(window)
        bPDLRunBOM = True
        ' Each check from here on can only set bPDLRunBOM to False, never back to True, so their
        ' order does not change the result.
        If CSSharedFunctions.CC_IsOtherMilenixItem(window) Then
            bPDLRunBOM = False
        End If

        If CSSharedFunctions.CC_IsCornerSection(window) And window.SeriesName = "Forgent Series" Then
            bPDLRunBOM = False
        End If
        ' Reads the back-end value of the Unit group's "Replacement Item" question, with "" as the
        ' fallback.
        Dim sUnitReplacementItemValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Replacement Item", True, "")

        If sUnitReplacementItemValue = "No Parts, Field Service Only" Then
            bPDLRunBOM = False
        End If

        ' For tabletop displays the BOM is skipped when a stock display part number is visible,
        ' non-empty and is not "None - Special Order".
        If CSSharedFunctions.CC_IsTabletopDisplayFromOption(window) Then
            Dim sNoneSpecialOrder As String = ""

            ' Each level of the question lookup is tested for Nothing before the next indexer is
            ' applied.
            If window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing Then
                If window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing Then
                    If window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible _
                        AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue IsNot Nothing Then
                        sNoneSpecialOrder = window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString

                        If sNoneSpecialOrder <> "" And sNoneSpecialOrder <> "None - Special Order" Then

                            bPDLRunBOM = False
                        End If
                    End If
                End If
            End If

        End If

        Dim sWindowProductName As String
        Dim bIsExternalVendorUnit As Boolean
        Dim bIsFenTechUnit As Boolean

        ' The product name comes from the shared CustomString helper and is used again inside the
        ' block below to exclude "Parts".
        sWindowProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, window)

        If sWindowProductName = "Test Item" Then
            bPDLRunBOM = False
        End If

        If bPDLRunBOM Then
            Dim bIsFSCSlidingDoor As Boolean
            Dim bIsFSCSlidingDoorTransom As Boolean
            Dim bIsCasement As Boolean
            Dim bIsSDLTSlidingDoor As Boolean
            Dim bIsSingleHung As Boolean
            Dim sHingeOrientationValue As String

            bIsExternalVendorUnit = CSSharedFunctions.CC_IsExternalVendorUnit(window)
            bIsFenTechUnit = CSSharedFunctions.CC_IsFenTechUnit(window)
            bIsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(window)
            bIsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(window)
            bIsCasement = CSSharedFunctions.CC_IsCasement(window)
            bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(window)
            sHingeOrientationValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True, "")

            bIsSDLTSlidingDoor = CSSharedFunctions.CC_IsRoyalPlastSlidingDoor(window)

            Dim bRunBOM As Boolean

            Dim bRunFentechBOM As Boolean = CSSharedFunctions.CC_RunFentechBOM(window)

            ' bRunBOM starts as True. An external vendor unit turns it off, but a True result from
            ' CC_RunFentechBOM turns it back on, and every check after that can only turn it off.
            ' Example: an external vendor unit with CC_RunFentechBOM True is back to True here,
            ' then becomes False if it is also a single hung unit without bIsFenTechUnit.
            bRunBOM = True

            If bIsExternalVendorUnit Then
                bRunBOM = False
            End If

            If bRunFentechBOM Then
                bRunBOM = True
            End If


            ' For a bIsFenTechUnit window that is not an external vendor unit, only the "Windquest
            ' Series" keeps its BOM.
            If bIsFenTechUnit And Not bIsExternalVendorUnit Then
                If Not (window.SeriesName.ToString().Equals("Windquest Series")) Then
                    bRunBOM = False
                End If
            End If

            If bIsFSCSlidingDoor Then
                bRunBOM = False
            End If

            ' A casement hinged "L" or "R" is excluded only when bIsFenTechUnit is False. The same
            ' holds for single hung units.
            If bIsCasement And (sHingeOrientationValue = "L" Or sHingeOrientationValue = "R") And Not bIsFenTechUnit Then
                bRunBOM = False
            End If
            If bIsSingleHung And Not bIsFenTechUnit Then
                bRunBOM = False
            End If
            ' When bIsFenTechUnit is True, sliding doors hinged "SDLT" and sliding door transoms
            ' are excluded.
            If bIsFenTechUnit Then
                If (bIsFSCSlidingDoor And (sHingeOrientationValue = "SDLT")) Or (bIsFSCSlidingDoorTransom) Then
                    bRunBOM = False
                End If
            End If

            If sWindowProductName = "Parts" Then
                bRunBOM = False
            End If
            If CSSharedFunctions.CC_IsPartsOnly(window) Then
                bRunBOM = False
            End If
            If CSSharedFunctions.CC_IsOtherShape(window) Then
                bRunBOM = False
            End If

            If bRunBOM Then
                CreateWindowBOMAssemblies(window)
                ' The window assemblies are always created when bRunBOM is True, but the
                ' frame-sash geometry BOM is skipped for windows where bIsSDLTSlidingDoor is True.
                If Not bIsSDLTSlidingDoor Then
                    Dim oParams2() = New Object() {window}
                    Me.LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "WindowGeoBom", oParams2)
                End If
            End If

            Dim bPanelStyleIsDeluxe As Boolean = False
            Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", True, "")
            Dim sPanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Type", True, "")

            ' The panel style counts as deluxe only when the panel type is "Deluxe" and the style
            ' text ends with "SDL". Both values default to "", which fails both tests.
            If sPanelType = "Deluxe" And sPanelStyle.EndsWith("SDL") Then
                bPanelStyleIsDeluxe = True
            End If

            Dim bIsCustomPanelStyle As Boolean = False
            If sPanelStyle.StartsWith("Custom Panel Style") Then
                bIsCustomPanelStyle = True
            End If


            If bRunBOM Then
                If window.ParentWindow Is Nothing Then 'prevents grilles from being added to extensions comprising a railing system
                    Dim oGridParams() = New Object() {window, 0}
                    ' Deluxe SDL panel styles get no grille handling at all. Custom panel styles
                    ' skip CalcGrilleBom but still reach the special-pattern checks below.
                    If (bPanelStyleIsDeluxe = False) Then
                        If bIsCustomPanelStyle = False Then
                            LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "CalcGrilleBom", oGridParams)
                        End If
                        If window.Grilleapp IsNot Nothing Then
                            If window.Grilleapp.DisplayName = "Performance Divided Lites" Then
                                If window.Grillepattern IsNot Nothing Then
                                    ' Special-pattern assemblies are created only when the
                                    ' pattern's GPI is 20 and it has no grille bars. The "Wood
                                    ' Removable" branch below applies the same test.
                                    If window.Grillepattern.GPI = 20 AndAlso window.Grillepattern.GrilleBars.Count = 0 Then
                                        CreatePDLAssembliesForSpecialPatterns(window)
                                    End If
                                End If
                            ElseIf window.Grilleapp IsNot Nothing Then
                                If window.Grilleapp.DisplayName = "Wood Removable" Then
                                    If window.Grillepattern IsNot Nothing Then
                                        If window.Grillepattern.GPI = 20 AndAlso window.Grillepattern.GrilleBars.Count = 0 Then
                                            CreateGrilleAssembliesForSpecialPatterns(window)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub


End Class
