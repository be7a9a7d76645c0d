' Cleans and normalizes a multilevel bill of materials one assembly at a time, then recurses into
' each child assembly. For each part it repairs the quantity and ID and fills in cost, profile
' alias, quantity and purchase description instructions. It then strips internal working
' instructions, converts text to ASCII within length limits and drops repeated instruction names.
' The assembly itself then gets releasing view, creation date and version stamps, the same text
' cleanup and de-duplication of route codes and instructions. GetPartCost and RemoveExtendedASCII
' are helpers for that walk.
Imports WeltaRia
Imports ZALDETIA.Interface.VSA
Imports ZALDETIA.Classes
Imports ZALDETIA.POFixMiscFile_Class
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Handles this assembly's parts and instructions first and ends by calling itself on each
    ''' direct child, so the tree is processed depth first. It reads MainCommon's first window on
    ''' every call, so it expects at least one; Common may have none, which switches the releasing
    ''' view logic below.
    ''' </summary>
    Private Sub CheckPartValues_FindPartsAndChildAssemblies(ByVal oAssembly As MultilevelBom, ByRef Common As AVSACommon, ByRef MainCommon As AVSACommon)
        Dim mblnIsVinyl As Boolean = CC_IsVinyl(MainCommon.Windows.Item(0))
        Dim blnIsTestRun As Boolean = CC_IsProductionTestAccountBOM(MainCommon.Windows.Item(0))
        Dim blnKeepCSSInstructions As Boolean = True
        Dim strUserName As String

        ' Matching users clear blnKeepCSSInstructions, which keeps the internal instructions
        ' listed below; everyone else, and any run without a UserObject, has them removed. The
        ' compare is exact and case-sensitive.
        If Me.UserObject IsNot Nothing Then
            strUserName = Me.UserObject.UserName.ToString
            Select Case strUserName
                Case "user.one@factory.example", "user.two@factory.example", "uthree", "uthree2", "user.three@factory.example", _
                     "ufour", "ufour2", "ufive", "ufive2", "usix", "useven", "ueight", "user.eight@factory.example", "user.nine@factory.example", "user.ten@factory.example"
                    blnKeepCSSInstructions = False
            End Select
        End If

        ' Deleted from every part while blnKeepCSSInstructions stays True; the next list is
        ' applied once per assembly after its parts.
        Dim strInstructionNamesToDelete As New List(Of String)
        strInstructionNamesToDelete.AddRange(New String() {"Part Class", "Wood Part Processing Complete", "BOM_MillPartForPaintedPart" _
                                                            , "BOM_SpliceID", "Original Radius (for BOM Debug Only)", "Linked Part" _
                                                            , "Default Width", "Default Width (Fractional Inches)", "Default Thickness", "Default Thickness (Fractional Inches)" _
                                                            , "Mill Part Length", "Mill Part Length (Fractional Inches)" _
                                                            , "BOM_Part Type", "BOM_Template Part Type", "BOM_ProcessedSmartPartNumber", "BOM_AddAssemblyForPart", "BOM_ProcessedMillPartPlaceHolder" _
                                                            , "BOM_Mill Part Number"
                                                            })

        Dim strAssemblyInstructionNamesToDelete As New List(Of String)

        strAssemblyInstructionNamesToDelete.AddRange(New String() {"BOM_SpliceID", "BOM_CommonFrame_Box Size", "BOM_CommonFrame_Box Size Width", "BOM_CommonFrame_Box Size Width (Fractional Inches)", "BOM_CommonFrame_Box Size Height" _
                                                            , "BOM_CommonFrame_Box Size Height (Fractional Inches)", "BOM_CommonFrame_Rough Opening Width", "BOM_CommonFrame_Rough Opening Width (Fractional Inches)" _
                                                            , "BOM_CommonFrame_Rough Opening Height", "BOM_CommonFrame_Rough Opening Height (Fractional Inches)", "BOM_Deleted Routed Code from Final Assembly" _
                                                            , "BOM_Deleted Routed Code from Final Assembly1", "BOM_Deleted Routed Code from Final Assembly2", "BOM_Deleted Routed Code from Final Assembly3" _
                                                            , "BOM_Part Type", "BOM_Template Part Type" _
                })


        For Each CurrentPart As MultilevelBomPart In oAssembly.Parts


            ' An infinite or negative quantity becomes 1; zero and NaN pass through unchanged.
            If CurrentPart.Value = Single.PositiveInfinity Or CurrentPart.Value < 0 Then
                CurrentPart.Value = 1
            End If

            ' A part without an ID becomes a special order: "Hardware" when the description starts
            ' with "Hdwr", otherwise "CustomSpecialOrderPart". Special orders also get a
            ' PurchaseDescription further down.
            If CurrentPart.ID = "" Then
                CurrentPart.ID = "CustomSpecialOrderPart"
                If CurrentPart.Description.StartsWith("Hdwr") Then
                    CurrentPart.ID = "Hardware"
                End If
                CurrentPart.SpecialOrder = True
            End If

            If mblnIsVinyl = False Then
                If CurrentPart.SpecialOrder = True Then
                    Dim strNewLocationCode As String = ""
                    Dim strNewLocationName As String = ""

                    If mblnIsVinyl = True Then

                        If mblnIsVinyl Then
                            strNewLocationCode = "2"
                            strNewLocationName = "2 - Small Parts Room"

                            AddNewPartInstruction(CurrentPart, "Warehouse Location Name", strNewLocationName)
                            AddNewPartInstruction(CurrentPart, "Warehouse Location Code", strNewLocationCode)

                            CurrentPart.WarehouseLocation = strNewLocationCode
                        End If
                    End If
                End If
            End If


            ' Test-account BOMs zero every quantity before GetPartCost, so any cost computed from
            ' the item master also comes out 0.
            If blnIsTestRun = True Then
                CurrentPart.Value = 0
            End If


            ' The template part type overwrites Part Type only when both exist on the part; the
            ' assembly's Part Type is synced the same way, but only as a side effect of finding
            ' such a part.
            If CurrentPart.Instructions.Item("Part Type") IsNot Nothing Then
                If CurrentPart.Instructions.Item("BOM_Template Part Type") IsNot Nothing Then
                    CurrentPart.Instructions.Item("Part Type").Value = CurrentPart.Instructions.Item("BOM_Template Part Type").Value

                    If oAssembly.Instructions.Item("Part Type") IsNot Nothing Then
                        If oAssembly.Instructions.Item("BOM_Template Part Type") IsNot Nothing Then
                            oAssembly.Instructions.Item("Part Type").Value = oAssembly.Instructions.Item("BOM_Template Part Type").Value
                        End If
                    End If
                End If
            End If

            ' Cost uses the part's original ID, before the CutToLength suffix below changes it.
            GetPartCost(Common, CurrentPart)

            If GetInstructionValues(CurrentPart.Instructions.Item("Profile")) = "1609" Then
                Dim strTemp As String = ""
            End If

            Dim strProfileModified As String = "No"
            ' For a wood part whose drawing marks width or thickness as varying, default and
            ' actual sizes are rounded to the nearest 1/64 inch and compared. Default Width 3.5
            ' and Part Width 3.52 round to 3.5 and 3.515625, which differ, so Profile Alias
            ' becomes the profile plus "G" and strProfileModified is "Yes". Thickness is checked
            ' only when the width test does not apply.
            If GetInstructionValues(CurrentPart.Instructions.Item("Profile Width From Drawing")).ToUpper = "VARIES" And GetInstructionValues(CurrentPart.Instructions.Item("Profile")).Length > 0 And GetInstructionValues(CurrentPart.Instructions.Item("Part Class")) = "Wood Part" Then

                Dim DblFloatRadius As Single = GeneralMath.Round(GetInstructionValues_Numeric(CurrentPart.Instructions.Item("Default Width")), 0.015625F, GeneralMath.RoundDirection.Normal)
                Dim dblPartValue As Single = GeneralMath.Round(GetInstructionValues_Numeric(CurrentPart.Instructions.Item("Part Width")), 0.015625F, GeneralMath.RoundDirection.Normal)

                If CommonConstants.SinglesAreEqual(DblFloatRadius, dblPartValue) = False Then
                    AddNewPartInstruction(CurrentPart, "Profile Alias", GetInstructionValues(CurrentPart.Instructions.Item("Profile")) & "G")
                    strProfileModified = "Yes"
                End If


            ElseIf GetInstructionValues(CurrentPart.Instructions.Item("Profile Thickness From Drawing")).ToUpper = "VARIES" And GetInstructionValues(CurrentPart.Instructions.Item("Profile")).Length > 0 And GetInstructionValues(CurrentPart.Instructions.Item("Part Class")) = "Wood Part" Then
                Dim DblFloatRadius As Single = GeneralMath.Round(GetInstructionValues_Numeric(CurrentPart.Instructions.Item("Default Thickness")), 0.015625F, GeneralMath.RoundDirection.Normal)
                Dim dblPartValue As Single = GeneralMath.Round(GetInstructionValues_Numeric(CurrentPart.Instructions.Item("Part Thickness")), 0.015625F, GeneralMath.RoundDirection.Normal)
                If CommonConstants.SinglesAreEqual(DblFloatRadius, dblPartValue) = False Then
                    AddNewPartInstruction(CurrentPart, "Profile Alias", GetInstructionValues(CurrentPart.Instructions.Item("Profile")) & "G")
                    strProfileModified = "Yes"
                End If
            End If


            ' Runs only while the assembly has no Grow Profile; the value reflects the current
            ' part's profile check and is also written to each direct child assembly.
            If GetInstructionValues(CurrentPart.Instructions.Item("Part Class")) = "Wood Part" And oAssembly.Name <> "Cutstock" And oAssembly.Instructions("Grow Profile") Is Nothing Then
                AddNewAssembyInstruction(oAssembly, "Grow Profile", strProfileModified)

                For Each oSubChild As MultilevelBom In oAssembly
                    AddNewAssembyInstruction(oSubChild, "Grow Profile", strProfileModified)
                Next

            End If

            ' Defaults Quantity to 1 only when it is missing.
            If CurrentPart.Instructions.Item("Quantity") Is Nothing Then
                AddNewPartInstruction(CurrentPart, "Quantity", CInt(1))
            End If


            If CurrentPart.SpecialOrder = True And CurrentPart.Instructions.Item("PurchaseDescription") Is Nothing Then
                AddNewPartInstruction(CurrentPart, "PurchaseDescription", CurrentPart.Description)
            End If


            If blnKeepCSSInstructions = True Then


                For Each strInstructionName As String In strInstructionNamesToDelete
                    If CurrentPart.Instructions.Item(strInstructionName) IsNot Nothing Then
                        RemovePartInstruction(CurrentPart.Instructions, strInstructionName)
                    End If

                Next
            End If


            ' The suffix is added only when Cut To Length is exactly "True".
            Select Case CurrentPart.ID
                Case "AluminumExtrusion", "AluminumExtrusionPainting"

                    If GetInstructionValues(CurrentPart.Instructions.Item("Cut To Length")) = "True" Then
                        CurrentPart.ID = CurrentPart.ID & "CutToLength"
                    End If

            End Select


            ' "A & B <x>" becomes "A and B  x ", which RemoveExtendedASCII then trims.
            CurrentPart.Description = CurrentPart.Description.Replace("&", "and").Replace("<", " ").Replace(">", " ")
            CurrentPart.Description = RemoveExtendedASCII(CurrentPart.Description)


            ' Part instruction names are capped at 100 characters and values at 1000; Trim runs
            ' after the cut, so results can be shorter than the cap.
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In CurrentPart.Instructions
                oInstruction.Name = RemoveExtendedASCII(oInstruction.Name)
                If oInstruction.Name.Length > 100 Then
                    oInstruction.Name = Left(oInstruction.Name, 100).Trim
                End If
                oInstruction.Value = RemoveExtendedASCII(oInstruction.Value)
                If oInstruction.Value.Length > 1000 Then
                    oInstruction.Value = Left(oInstruction.Value, 1000).Trim
                End If
            Next

            Dim oNames As New List(Of String)

            ' Walking from the end keeps the last instruction of each name, and removing at a
            ' higher index never shifts indices still to visit. For names A, B, A: index 2 keeps
            ' A, index 1 keeps B, index 0 is removed.
            For inumbername As Integer = CurrentPart.Instructions.Count - 1 To 0 Step -1
                If oNames.Contains(CurrentPart.Instructions(inumbername).Name) Then
                    CurrentPart.Instructions.RemoveAt(inumbername)

                Else
                    oNames.Add(CurrentPart.Instructions(inumbername).Name)
                End If
            Next
            CurrentPart.Instructions.Sort()


        Next

        'Description can never be blank
        If oAssembly.Description = "" Then
            ' Uses the full Name, before it is sanitized and cut to 100 characters below.
            oAssembly.Description = oAssembly.Name
        End If

        'Added For BOM Versioning
        If oAssembly.Instructions("Test PK Version") IsNot Nothing Then
            ' Dropped only for users on the development server, and only when Common has a window
            ' to check.
            If Common.Windows.Count > 0 AndAlso CC_IsUserOnDevServer(Common.Windows(0)) = True Then
                DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions("Test PK Version"))
            End If
        End If


        If blnKeepCSSInstructions = True Then

            For Each strCheckingInstructionTOdelete As String In strAssemblyInstructionNamesToDelete


                If oAssembly.Instructions.Item(strCheckingInstructionTOdelete) IsNot Nothing Then
                    DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions.Item(strCheckingInstructionTOdelete))
                End If
            Next
        End If


        ' Without windows, a "Common Instructions" assembly lacking a releasing view copies it
        ' from the first top-level BOM that has one, or gets an empty value.
        If Common.Windows.Count = 0 Then
            If oAssembly.Name = "Common Instructions" And oAssembly.Instructions.Item("Releasing View") Is Nothing Then
                Dim strNewView As String = ""
                For Each oAParent As MultilevelBom In Common.MultiLevelBOM
                    If oAParent.Instructions("Releasing View") IsNot Nothing Then
                        strNewView = oAParent.Instructions("Releasing View").Value
                        Exit For
                    End If
                Next
                AddNewAssembyInstruction(oAssembly, "Releasing View", strNewView)
            End If
        Else

            Dim blnIsFieldServiceOrder As Boolean = CC_IsFieldService(MainCommon.Windows(0))

            ' The Unit Type answer is used unless a field service order has a non-empty
            ' Replacement Item, which replaces it.
            Dim strQuestionReleasingView As String = GetQuestionCurrentBackEndValue(MainCommon.Windows(0), "Unit", "Unit Type", True, "")
            Dim strReplacementReleasingView As String = GetQuestionCurrentBackEndValue(MainCommon.Windows(0), "Unit", "Replacement Item", True, "")

            If blnIsFieldServiceOrder = True And strReplacementReleasingView <> "" Then
                strQuestionReleasingView = strReplacementReleasingView
            End If


            If strQuestionReleasingView <> "" Then

                If strQuestionReleasingView <> "Complete Unit" Then

                    If oAssembly.Name = "Common Instructions" And oAssembly.Instructions("Releasing View") IsNot Nothing Then

                        Dim strOthersReleasingView As String = GetInstructionValues(oAssembly.Instructions("Releasing View"))
                        Dim strNewView As String = ""
                        Dim intCount As Integer = 0
                        ' intCount totals top-level BOMs across all windows and strNewView keeps
                        ' the last one's view. The existing view is replaced only when there is
                        ' exactly one such BOM with a non-empty, different view; a missing view is
                        ' not added here.
                        For Each oWindow As WeltaRia.AWindow In Common.Windows
                            For Each oAParent As MultilevelBom In oWindow.MultiLevelBOM
                                intCount += 1
                                strNewView = GetInstructionValues(oAParent.Instructions("Releasing View"))
                            Next
                        Next


                        If intCount = 1 And strNewView <> "" Then
                            If strOthersReleasingView <> strNewView Then
                                oAssembly.Instructions("Releasing View").Value = strNewView
                            End If
                        End If
                    End If
                End If


            End If
        End If


        ' Stamps creation date, zone text and, when DataAccess exists, the PK version on "Common
        ' Instructions" and "Unit" assemblies whose main parent is not "Configuration Options".
        ' strDate carries whatever GetDateTime leaves in it.
        If (oAssembly.Name = "Common Instructions" Or oAssembly.Name = "Unit") And BOM_GetParentAssembly_MainAssembly(Common, oAssembly).Name <> "Configuration Options" Then
            Dim strDate As String = ""
            Dim TS As New TimeSpan
            Dim datetime As String = GetDateTime(MainCommon.LibraryObject, True, strDate, TS)
            AddNewAssembyInstruction(oAssembly, "BOM Creation Date", datetime)
            AddNewAssembyInstruction(oAssembly, "BOM Creation Date Zone", strDate)


            If Me.DataAccess IsNot Nothing Then
                AddNewAssembyInstruction(oAssembly, "BOM PK", Me.DataAccess.PKVersion)
            End If

        End If


        'Key part values.
        oAssembly.Name = RemoveExtendedASCII(oAssembly.Name)
        If oAssembly.Name.Length > 100 Then
            oAssembly.Name = Left(oAssembly.Name, 100).Trim
        End If


        oAssembly.Description = RemoveExtendedASCII(oAssembly.Description)


        ' Assembly values get a larger cap of 2500 characters; names are still cut to 100.
        For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oAssembly.Instructions
            oInstruction.Name = RemoveExtendedASCII(oInstruction.Name)
            If oInstruction.Name.Length > 100 Then
                oInstruction.Name = Left(oInstruction.Name, 100).Trim
            End If
            oInstruction.Value = RemoveExtendedASCII(oInstruction.Value)
            If oInstruction.Value.Length > 2500 Then
                oInstruction.Value = Left(oInstruction.Value, 2500).Trim
            End If
        Next

        If oAssembly.Routing IsNot Nothing Then

            Dim mlist As New ArrayList()
            ' Scanned from the end, so an entry that BOM_CheckRouteCodeExist matches against codes
            ' already kept is removed, and later entries win over earlier ones.
            For inumber As Integer = oAssembly.Routing.Count - 1 To 0 Step -1
                If BOM_CheckRouteCodeExist(mlist, oAssembly.Routing(inumber)) Then oAssembly.Routing.RemoveAt(inumber) Else mlist.Add(oAssembly.Routing(inumber))
            Next

            'does it only have 2 parts?
            If oAssembly.Count = 0 AndAlso oAssembly.Parts.Count = 2 Then
                'do they contain the labor and overhead part
                If oAssembly.Parts.Item("Bradedor Labor") IsNot Nothing AndAlso oAssembly.Parts.Item("Bradedor Overhead") IsNot Nothing Then
                    'delete all the routing codes that do not have the word "Master" in the name
                    For j As Integer = oAssembly.Routing.Count - 1 To 0 Step -1
                        ' Applies only to leaf assemblies with exactly the labor and overhead
                        ' parts; Contains is case-sensitive, so a name with only lowercase
                        ' "master" is removed.
                        If Not oAssembly.Routing(j).name.contains("Master") Then
                            oAssembly.Routing.RemoveAt(j)
                        End If
                    Next
                End If
            End If

        End If

        'remove duplicate instructions
        Dim mlist2 As New List(Of String)

        ' Same last-wins de-duplication as for parts, done before sorting.
        For inumbername As Integer = oAssembly.Instructions.Count - 1 To 0 Step -1
            If mlist2.Contains(oAssembly.Instructions(inumbername).Name) Then
                oAssembly.Instructions.RemoveAt(inumbername)

            Else
                mlist2.Add(oAssembly.Instructions(inumbername).Name)
            End If
        Next
        mlist2.Clear()


        oAssembly.Instructions.Sort()

        ' Each child runs after this assembly is fully cleaned, with the same Common and
        ' MainCommon.
        For Each oSubAssembly As MultilevelBom In oAssembly
            CheckPartValues_FindPartsAndChildAssemblies(oSubAssembly, Common, MainCommon)

        Next

    End Sub
    ''' <summary>
    ''' An existing Cost is kept. Otherwise Price is copied as is, and only when neither exists is
    ''' the item master queried for MaterialCost by part ID.
    ''' </summary>
    Private Sub GetPartCost(ByVal commom As VSACommon, ByVal oPart As MultilevelBomPart)

        If oPart.Instructions("Cost") Is Nothing Then
            If oPart.Instructions("Price") IsNot Nothing Then
                AddNewPartInstruction(oPart, "Cost", oPart.Instructions("Price").Value)


            Else


                Dim dblCost As Single = 0


                Dim dt As DataTable = BOM_GetFieldsFromItemMasters(Me.LibraryObject, oPart.ID, "MaterialCost")
                If dt IsNot Nothing Then

                    ' With several rows, the last non-null numeric MaterialCost wins, rounded up
                    ' to 0.0001.
                    For Each dr As System.Data.DataRow In dt.Rows
                        If dr IsNot Nothing Then
                            If IsDBNull(dr("MaterialCost")) = False Then
                                If IsNumeric(dr("MaterialCost")) = True Then
                                    dblCost = CommonLibrary.GeneralMath.Round(dr("MaterialCost"), 0.0001F, CommonLibrary.GeneralMath.RoundDirection.Up)
                                End If
                            End If
                        End If
                    Next
                End If
                ' A missing or zero material cost stays 0; otherwise it is multiplied by the
                ' quantity, so 2.50003 rounded up to 2.5001 with quantity 4 gives about 10.0004. A
                ' Cost instruction is added either way.
                If dblCost = 0 Then
                    dblCost = 0
                Else
                    dblCost = oPart.Value * dblCost

                End If

                AddNewPartInstruction(oPart, "Cost", dblCost)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Forces text into the ASCII code page. The listed characters are first swapped for readable
    ''' ASCII such as " 1/2"; then an ASCII round trip with a "?" fallback turns any other non-ASCII
    ''' character into "?", so "café" becomes "caf?". Trim runs last, removing spaces the
    ''' replacements leave at either end.
    ''' </summary>
    Private Function RemoveExtendedASCII(ByVal strValue As String) As String
        strValue = strValue.Replace(ChrW(8211), "-")
        strValue = strValue.Replace(ChrW(160), " ")
        strValue = strValue.Replace(ChrW(188), " 1/4")
        strValue = strValue.Replace(ChrW(189), " 1/2")
        strValue = strValue.Replace(ChrW(190), " 3/4")
        Dim latinEncoder As System.Text.Encoding = Text.Encoding.GetEncoding(Text.Encoding.ASCII.CodePage, New System.Text.EncoderReplacementFallback("?"), New System.Text.DecoderReplacementFallback("?"))

        strValue = latinEncoder.GetString(latinEncoder.GetBytes(strValue))
        strValue = Trim(strValue)

        Return strValue


    End Function


End Class
