' Cleans up and regroups a multilevel bill of materials made of nested MultilevelBom assemblies,
' each carrying Parts and named Instructions. The Filter routines walk an assembly tree and drop
' empty instructions, unwanted parts and childless assemblies. Each list filter first takes a
' clone as a fixed snapshot, then removes from the live list at the snapshot index minus the count
' already removed. GroupWoodPartsInAssembliesWithSameProfile drives the regrouping for every
' window. It merges sibling wood-part assemblies into each "Glazing Bead" assembly, flags the
' merged originals with a "RemoveAssembly" instruction, and then refilters, so parts carrying that
' flag drop out.
Imports System.Text.RegularExpressions
Imports TormeVex
Imports WeltaRia.VSACommon
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports ZALDETIA.User
Imports System.Data.SqlClient
Partial Public Class BillOfMaterials : Inherits GeneratedScript_BillOfMaterials
#Region "SUPPORTING FUNCTIONS"
    ''' <summary>
    ''' Searches only one level: the given assembly itself and its direct children, not
    ''' grandchildren. All matches by exact name are returned, so duplicates give several entries,
    ''' and no match gives an empty list rather than Nothing.
    ''' </summary>
    Private Function FindSubAssembly(ByVal oMLB As MultilevelBom, ByVal strName As String) As MultilevelBomList

        Dim oSearchMLB As MultilevelBom
        Dim lstReturn As New MultilevelBomList

        ' The root is tested on its own because the For Each below visits only its children.
        If oMLB.Name = strName Then
            lstReturn.Add(oMLB)
        End If
        For Each oSearchMLB In oMLB
            If oSearchMLB.Name = strName Then
                lstReturn.Add(oSearchMLB)
            End If
        Next

        Return lstReturn

    End Function
#End Region

    ''' <summary>
    ''' Cleans post-order, so every child subtree is filtered before this node's own lists. No
    ''' assemblies are removed here, only instructions and parts.
    ''' </summary>
    Sub FilterMultiLevelBOM(ByVal oMLB As MultilevelBom)
        'clean up the Multilevel bom below oMLB
        Dim c As Integer
        ' A leaf with no children skips the recursion but still has its own instructions and parts
        ' filtered below.
        If oMLB.Count > 0 Then
            For c = 0 To oMLB.Count - 1
                FilterMultiLevelBOM(oMLB(c))
            Next
        End If

        ' Instructions go first and parts second. FilterMultiLevelBOMPartList also cleans the
        ' instruction lists of the parts it keeps.
        FilterMultiLevelBOMInstructionList(oMLB.Instructions)
        FilterMultiLevelBOMPartList(oMLB.Parts)
    End Sub

    ''' <summary>
    ''' Builds new MultilevelBomInstruction objects from Name, Value and InstructionType, so
    ''' removing from the result leaves oList untouched. A Nothing or empty input yields an empty
    ''' list, never Nothing.
    ''' </summary>
    Function CloneMultiLevelBOMInstructionList(ByVal oList As MultilevelBomInstructionList) As MultilevelBomInstructionList
        Dim lstReturn As New MultilevelBomInstructionList
        Dim oInstr As MultilevelBomInstruction
        If Not oList Is Nothing Then
            If oList.Count > 0 Then
                For Each oInstr In oList
                    ' Only these three properties are carried over. Anything else on the source
                    ' instruction is absent from the copy.
                    lstReturn.Add(New MultilevelBomInstruction(oInstr.Name, oInstr.Value, oInstr.InstructionType))
                Next
            End If
        End If
        Return lstReturn
    End Function

    ''' <summary>
    ''' Builds a snapshot of a part list, copying ID, Value and SpecialOrder. Each part also gets a
    ''' separately cloned instruction list. A Nothing input yields an empty list.
    ''' </summary>
    Function CloneMultiLevelBOMPartList(ByVal oList As MultilevelBomPartList) As MultilevelBomPartList
        Dim lstReturn As New MultilevelBomPartList
        Dim oPart As MultilevelBomPart
        Dim oSourcePart As MultilevelBomPart
        If Not oList Is Nothing Then
            If oList.Count > 0 Then
                For Each oSourcePart In oList
                    oPart = New MultilevelBomPart(oSourcePart.ID, oSourcePart.Value, oSourcePart.SpecialOrder)
                    ' The cloned Instructions is never Nothing, even when the source part's list
                    ' is Nothing. Callers can therefore read lstAlt(c).Instructions.Count without
                    ' a null check.
                    oPart.Instructions = CloneMultiLevelBOMInstructionList(oSourcePart.Instructions)
                    lstReturn.Add(oPart)
                Next
            End If
        End If
        Return lstReturn
    End Function
    ''' <summary>
    ''' Filters this node's parts before recursing, then prunes children bottom-up. A child is
    ''' dropped only when, after its own filtering, it has no children and its name does not contain
    ''' the Assembly text.
    ''' </summary>
    Sub FilterMultiLevelBOMPartsOnly(ByVal oMLB As MultilevelBom, ByVal Assembly As String, ByVal Part As String)
        'clean up the Multilevel bom below oMLB
        Dim c As Integer = 0
        ' Keeps only the parts whose Description instruction equals Part.
        FilterMultiLevelBOMPartListPartsOnly(oMLB.Parts, Assembly, Part)
        If oMLB.Count > 0 Then
            ' Runs from the last index down, so removing oMLB(c) does not shift the children still
            ' to be visited.
            For c = oMLB.Count - 1 To 0 Step -1
                FilterMultiLevelBOMPartsOnly(oMLB(c), Assembly, Part)
                ' The child's Count is read after the recursive call, so a child is judged on what
                ' is left once its own descendants have been pruned.
                If oMLB(c).Count < 1 Then
                    If oMLB(c).Name.IndexOf(Assembly) < 0 Then
                        oMLB.Remove(oMLB(c))
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks a clone of the list while tracking the latest "Description" value. Removals from oList
    ''' use the snapshot index minus NumRemoved to stay aligned with the live list.
    ''' </summary>
    Sub FilterMultiLevelBOMInstructionListPartsOnly(ByRef oList As MultilevelBomInstructionList, ByVal Assembly As String, ByVal Part As String)
        Dim RemoveInstruction As Boolean
        Dim lstAlt As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oList)
        Dim c As Integer
        Dim NumRemoved As Integer = 0
        Dim sTempAssemblyName As String = ""
        RemoveInstruction = False
        If Not lstAlt Is Nothing Then
            If lstAlt.Count > 0 Then
                For c = 0 To lstAlt.Count - 1
                    If lstAlt(c).Name = "Description" Then
                        sTempAssemblyName = lstAlt(c).Value
                    End If
                    If sTempAssemblyName = Part Then
                        Dim dummygoaway As String = ""
                    End If
                    If RemoveInstruction Then
                        oList.RemoveAt(c - NumRemoved)
                        NumRemoved = NumRemoved + 1
                    End If
                Next
            End If

        End If


    End Sub
    ''' <summary>
    ''' Keeps a part only when the value of its last "Description" instruction equals Part exactly.
    ''' A part with no Description is compared as "", so it is removed unless Part is also "".
    ''' </summary>
    Sub FilterMultiLevelBOMPartListPartsOnly(ByRef oList As MultilevelBomPartList, ByVal Assembly As String, ByVal Part As String)
        Dim c As Integer
        Dim d As Integer
        Dim RemoveBOMPart As Boolean
        ' The clone fixes the indices to iterate over, while oList shrinks as parts are removed
        ' from it.
        Dim lstAlt As MultilevelBomPartList = CloneMultiLevelBOMPartList(oList)
        Dim NumRemoved As Integer = 0

        If Not lstAlt Is Nothing Then
            If lstAlt.Count > 0 Then
                For c = 0 To lstAlt.Count - 1
                    RemoveBOMPart = False
                    Dim sTempAssemblyName As String = ""
                    ' If a part holds several Description instructions, the later one overwrites
                    ' the earlier, so only the last one counts.
                    For d = 0 To lstAlt(c).Instructions.Count - 1
                        If lstAlt(c).Instructions(d).Name = "Description" Then
                            sTempAssemblyName = lstAlt(c).Instructions(d).Value
                        End If
                    Next
                    If Not sTempAssemblyName = Part Then
                        RemoveBOMPart = True
                    End If
                    If RemoveBOMPart Then
                        ' Maps the snapshot index to the live list. Example: parts A, B, C with A
                        ' and C removed. At c=0 the call is RemoveAt(0), NumRemoved becomes 1, and
                        ' at c=2 it is RemoveAt(1), which is C's position by then.
                        oList.RemoveAt(c - NumRemoved)
                        NumRemoved = NumRemoved + 1
                    ElseIf Not lstAlt(c).Instructions Is Nothing Then
                        If lstAlt(c).Instructions.Count > 0 Then
                        End If
                    End If
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Removes every instruction whose Value is Nothing or has zero length, using the same snapshot
    ''' and offset scheme as the part filters.
    ''' </summary>
    Sub FilterMultiLevelBOMInstructionList(ByRef oList As MultilevelBomInstructionList)
        Dim lstAlt As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oList)
        Dim c As Integer
        Dim NumRemoved As Integer = 0

        If Not lstAlt Is Nothing Then
            If lstAlt.Count > 0 Then
                For c = 0 To lstAlt.Count - 1
                    ' Nothing is tested first so that .Length in the ElseIf is never read on a
                    ' null Value.
                    If lstAlt(c).Value Is Nothing Then
                        oList.RemoveAt(c - NumRemoved)
                        NumRemoved = NumRemoved + 1
                    ElseIf lstAlt(c).Value.Length = 0 Then
                        oList.RemoveAt(c - NumRemoved)
                        NumRemoved = NumRemoved + 1
                    End If
                Next
            End If

        End If

    End Sub
    ''' <summary>
    ''' A part survives if it has no "RemoveAssembly" instruction and either a positive Value or a
    ''' non-empty ID that does not contain "**No window". Every other part is removed. Example:
    ''' Value 0 with ID "X1" is kept, while Value 2 carrying RemoveAssembly is removed.
    ''' </summary>
    Sub FilterMultiLevelBOMPartList(ByRef oList As MultilevelBomPartList)
        Dim lstAlt As MultilevelBomPartList = CloneMultiLevelBOMPartList(oList)
        Dim c As Integer
        Dim NumRemoved As Integer = 0

        If Not lstAlt Is Nothing Then
            If lstAlt.Count > 0 Then
                For c = 0 To lstAlt.Count - 1
                    Dim RemoveBOMPart As Boolean = True
                    ' Value <> 0 together with Value > 0 amounts to Value > 0, so zero and
                    ' negative quantities fall through to the ID test.
                    If lstAlt(c).Value <> 0.0F AndAlso lstAlt(c).Value > 0.0F AndAlso lstAlt(c).Instructions("RemoveAssembly") Is Nothing Then
                        RemoveBOMPart = False
                    Else
                        Dim debug As String = "Stop"
                    End If
                    If lstAlt(c).Value <> 0.0F AndAlso lstAlt(c).Value > 0.0F AndAlso lstAlt(c).Instructions("RemoveAssembly") Is Nothing Then
                        RemoveBOMPart = False
                    Else
                        Dim debug As String = "Stop"
                    End If
                    ' This second route keeps a zero-quantity part when it has a real ID. The
                    ' RemoveAssembly check still wins, so flagged parts go whatever their ID.
                    If Not lstAlt(c).ID = Nothing AndAlso Len(lstAlt(c).ID) > 0 AndAlso lstAlt(c).ID.ToString.Contains("**No window") = False AndAlso lstAlt(c).Instructions("RemoveAssembly") Is Nothing Then
                        RemoveBOMPart = False
                    End If
                    If RemoveBOMPart Then
                        oList.RemoveAt(c - NumRemoved)
                        NumRemoved = NumRemoved + 1
                    ElseIf Not lstAlt(c).Instructions Is Nothing Then
                        If lstAlt(c).Instructions.Count > 0 Then
                            ' Indexes the live list at c - NumRemoved, which is this kept part's
                            ' current position. Its own instructions are then stripped of empty
                            ' values in place.
                            FilterMultiLevelBOMInstructionList(oList(c - NumRemoved).Instructions)
                        End If
                    End If
                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' Iterates window, then top-level BOM item, then parent assembly, then sub-assembly. Each
    ''' unflagged "Glazing Bead" sub-assembly absorbs matching siblings, then is filtered, counted
    ''' and given run-time instructions. Afterwards each parent and each top-level item of
    ''' Common.MultiLevelBOM has its part list refiltered.
    ''' </summary>
    Public Sub GroupWoodPartsInAssembliesWithSameProfile(ByVal Common As VSACommon)
        Dim b As Integer
        'look for subassemblies with the same profile between parent assemblies 
        'and move the wood parts to that sub assembly if existing
        For b = 0 To Common.Windows.Count - 1
            Dim oItem As MultilevelBom
            ' Only the children of each window's top-level item are treated as parent assemblies;
            ' the top-level item's own parts are not merged here.
            For Each oItem In Common.Windows(b).MultiLevelBOM
                Dim oParentAssembly As MultilevelBom
                For Each oParentAssembly In oItem 'we will check all other subassemblies for matches
                    ' Parents flagged by an earlier merge are skipped entirely.
                    If Not oParentAssembly.Instructions("RemoveAssembly") Is Nothing Then
                        Continue For 'don't look for matches in assemblies being removed
                    End If
                    Dim oSubAssembly As MultilevelBom
                    For Each oSubAssembly In oParentAssembly
                        'don't look for matches in assemblies being removed
                        If oSubAssembly.Name = "Glazing Bead" AndAlso oSubAssembly.Instructions("RemoveAssembly") Is Nothing Then
                            ' The merge only appends to Parts, Instructions and the name. It adds
                            ' or removes no children of oParentAssembly, so the enclosing For Each
                            ' over oParentAssembly continues.
                            GroupWoodPartsMoveToSameProfileAssembly(oParentAssembly, oSubAssembly)
                            ' Runs after the merge so the part copies just added go through the
                            ' same quantity, ID and RemoveAssembly rules.
                            FilterMultiLevelBOMPartList(oSubAssembly.Parts)
                            ' Called after filtering, so the count it records is the number of
                            ' parts that survived.
                            AddAssemblyWoodPartsCountInstruction(oSubAssembly)
                            AddRunTimeInstructionToWoodPartsAndAssemblies(oSubAssembly)
                        End If
                    Next
                    ' The parent's own parts are refiltered after all its children are processed,
                    ' so any of them flagged with RemoveAssembly are dropped.
                    AFilterBOMAssemblies(oParentAssembly)
                    FilterMultiLevelBOMPartList(oParentAssembly.Parts)
                Next
            Next
        Next b
        Dim oTempAssembly As MultilevelBom
        ' Top-level items of the common BOM are handled in a second pass, after every window has
        ' been regrouped. Each one has its own part list filtered.
        For Each oItem As MultilevelBom In Common.MultiLevelBOM
            For Each oTempAssembly In oItem
                If Not oTempAssembly.Instructions("RemoveAssembly") Is Nothing Then
                    Continue For 'don't look for matches in assemblies being removed
                End If
            Next
            ' Only the item's own Parts are filtered here; the assemblies below it are not touched
            ' by this call.
            FilterMultiLevelBOMPartList(oItem.Parts)
        Next

    End Sub

    ''' <summary>
    ''' Merges siblings of oSubAssembly that share its numeric profile and finished length into it.
    ''' Parts are copied in, the originals and their source assemblies are flagged with one shared
    ''' "RemoveAssembly" instruction, and quantities, name and instructions are carried over. Only
    ''' the flag's name is tested by the checks shown; its value is never read.
    ''' </summary>
    Public Sub GroupWoodPartsMoveToSameProfileAssembly(ByVal oParentAssembly As MultilevelBom, ByVal oSubAssembly As MultilevelBom)
        'this test process will find similar wood parts and group them in one subassembly labelled 
        'the same as the parent profile  e.g. "75 Series Subassemblies" 

        'determine the part profile, compare to all other wood part profiles
        'if the same move into subassembly
        'if this is the first part with this profile create a subassembly based on the profile

        Dim oRemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "*^%%$%$")
        ' Treats an assembly as a wood part when it has both "Manufacturing Process" and "Profile"
        ' instructions and the profile starts with a digit. Example: "75 Series" qualifies,
        ' "Series 75" does not. Anything else returns without changes.
        If Not oSubAssembly.Instructions("Manufacturing Process") Is Nothing And Not oSubAssembly.Instructions("Profile") Is Nothing AndAlso oSubAssembly.Instructions("Profile").Value.Length > 0 AndAlso IsNumeric(oSubAssembly.Instructions("Profile").Value.Substring(0, 1)) Then
            Dim sParentProfile As String
            sParentProfile = oSubAssembly.Instructions("Profile").Value
            ' Compares against every other child of the same parent. Siblings merged earlier
            ' already carry the flag and are skipped.
            For Each oLoopAssembly As MultilevelBom In oParentAssembly
                ' Reference comparison, so a distinct sibling with the same name is still
                ' considered.
                If oLoopAssembly Is oSubAssembly Then
                    Continue For 'this parts looking for match part
                End If
                If Not oLoopAssembly.Instructions("RemoveAssembly") Is Nothing Then
                    Continue For 'Don't look for parts in assemblies that are being removed
                End If
                'we have found a wood part with this parent profile
                If Not oLoopAssembly.Instructions("Manufacturing Process") Is Nothing And Not oLoopAssembly.Instructions("Profile") Is Nothing Then
                    'this is a wood part
                    If oLoopAssembly.Instructions("Profile").Value.Length > 0 AndAlso IsNumeric(oLoopAssembly.Instructions("Profile").Value.Substring(0, 1)) Then
                        ' Profiles must match exactly as strings, including case and spacing.
                        If oLoopAssembly.Instructions("Profile").Value = sParentProfile Then
                            'this is a match
                            'make sure the assembly label is correct (since the assembly label might have been entered incorrectly
                            If GetInstructionValues(oLoopAssembly.Instructions("Assembly Label")).Length > 0 Then
                                If GetInstructionValues(oLoopAssembly.Instructions("Assembly Label")) <> GetInstructionValues(oSubAssembly.Instructions("Assembly Label")) Then
                                    Continue For 'need to make sure user didn't put this part in another assembly
                                End If
                            End If
                            Dim sProfileWoodPartLength As String = GetInstructionValues(oLoopAssembly.Instructions("Finished Wood Part Length"))
                            Dim sSubAsseblyWoodPartLength As String = GetInstructionValues(oSubAssembly.Instructions("Finished Wood Part Length"))
                            ' Finished lengths are compared as the text returned by
                            ' GetInstructionValues, so "24" and "24.0" count as different.
                            If sProfileWoodPartLength = sSubAsseblyWoodPartLength Then
                                'this is a wood part
                                'we will create the wood part in the subassembly and remove to wood part from the old assembly
                                If oSubAssembly.Name = "Head Rail" Then
                                    Dim idebug8 = ""
                                End If

                                Dim dblTotalCutstockQuantity As Single = 0
                                Dim strSourceCutstockQuantity As String
                                Dim oNewPart As MultilevelBomPart
                                ' Copies are added rather than the originals being moved, and each
                                ' original part and its assembly gets the flag. The later filters
                                ' then drop the originals and keep the copies.
                                For Each oPart As MultilevelBomPart In oLoopAssembly.Parts
                                    'we need to create the new parts as we are moving them
                                    'if we mark the existing ones to be removed we end up wih no parts and no subassembly
                                    oNewPart = New MultilevelBomPart
                                    oNewPart = CopyBOMParts(oNewPart, oPart)
                                    oSubAssembly.Parts.Add(oNewPart)
                                    ' The same instruction object is added everywhere, which is
                                    ' what lets the identity check further down recognise it.
                                    oPart.Instructions.Add(oRemoveInstruction)
                                    oLoopAssembly.Instructions.Add(oRemoveInstruction)
                                    ' Totals the numeric "Quantity" values of the copies. Example:
                                    ' quantities "2", "3" and "x" give 5, since non-numeric text
                                    ' is skipped.
                                    strSourceCutstockQuantity = GetInstructionValues(oNewPart.Instructions("Quantity"))
                                    If IsNumeric(strSourceCutstockQuantity) Then
                                        dblTotalCutstockQuantity = dblTotalCutstockQuantity + CSng(strSourceCutstockQuantity)
                                    End If
                                Next
                                'moveAndChange instructions - begin
                                If Not oSubAssembly.Instructions("Assembly Part Count") Is Nothing Then
                                    If IsNumeric(oSubAssembly.Instructions("Assembly Part Count").Value) Then
                                        oSubAssembly.Instructions("Assembly Part Count").Value = CStr(CDbl(oSubAssembly.Instructions("Assembly Part Count").Value) + dblTotalCutstockQuantity)
                                        dblTotalCutstockQuantity = CInt(oSubAssembly.Instructions("Assembly Part Count").Value)
                                    End If
                                End If
                                ' Example: "Glazing Bead" absorbing "Sill Bead" becomes "Glazing
                                ' Bead/Sill Bead". The Contains test keeps a name from being
                                ' appended twice.
                                If Not oSubAssembly.Name.Contains(oLoopAssembly.Name) Then
                                    oSubAssembly.Name = oSubAssembly.Name + "/" + oLoopAssembly.Name
                                End If
                                ' Instructions the sub-assembly already has keep their own values;
                                ' only missing ones are taken from the sibling.
                                For Each oInstruction As MultilevelBomInstruction In oLoopAssembly.Instructions
                                    ' Identity comparison excludes the shared RemoveAssembly flag,
                                    ' so the surviving sub-assembly is not marked for removal.
                                    If Not oInstruction Is oRemoveInstruction Then
                                        If oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
                                            Dim strInstructionName As String = oInstruction.Name
                                            ' The two instructions named in the Case lines below
                                            ' are left out because they are rebuilt when the BOM
                                            ' is filtered again.
                                            Select Case strInstructionName
                                                Case "Template Info Inherited from Similar Wood Part"
                                                    Continue For 'we will reload the template instruction when we refilter the bom 
                                                Case "Wood Part Processing Time"
                                                    Continue For 'we will recalc the time instruction when we refilter the bom 
                                                Case Else
                                                    oSubAssembly.Instructions.Add(oInstruction)
                                            End Select
                                        End If
                                    End If
                                Next
                                ' Repeats the part move level by level, four levels below the
                                ' sub-assembly, pairing each level with the same depth in the
                                ' sibling. Each unflagged child of the sub-assembly receives
                                ' copies of the parts from every child of the sibling at that
                                ' depth.
                                If oSubAssembly.Count > 0 Then
                                    For Each oSubSubAssembly As MultilevelBom In oSubAssembly
                                        If oSubSubAssembly.Instructions("RemoveAssembly") Is Nothing Then
                                            ' Children of the sibling are flagged as their parts
                                            ' are copied, the same way the sibling itself was.
                                            For Each oTempAssembly2 As MultilevelBom In oLoopAssembly
                                                For Each oPart2 As MultilevelBomPart In oTempAssembly2.Parts
                                                    oNewPart = New MultilevelBomPart
                                                    oNewPart = CopyBOMParts(oNewPart, oPart2)
                                                    oSubSubAssembly.Parts.Add(oNewPart)
                                                    oPart2.Instructions.Add(oRemoveInstruction)
                                                    oTempAssembly2.Instructions.Add(oRemoveInstruction)
                                                Next
                                                ' Each receiving child's "Finished Cutstock
                                                ' Quantity" is overwritten with the total from above
                                                ' rather than added to.
                                                If Not oSubSubAssembly.Instructions("Finished Cutstock Quantity") Is Nothing Then
                                                    oSubSubAssembly.Instructions("Finished Cutstock Quantity").Value = CStr(dblTotalCutstockQuantity)
                                                End If
                                                ' At this first level only, every other instruction
                                                ' whose name contains " Cutstock Quantity" and holds
                                                ' a number is also set to the total; non-numeric
                                                ' values are left alone.
                                                For Each oTempInstruction As MultilevelBomInstruction In oSubSubAssembly.Instructions
                                                    If oTempInstruction.Name.Contains(" Cutstock Quantity") And oTempInstruction.Name <> "Finished Cutstock Quantity" Then
                                                        If IsNumeric(oTempInstruction.Value) Then
                                                            oTempInstruction.Value = CStr(dblTotalCutstockQuantity)
                                                        End If
                                                    End If
                                                Next
                                                ' The deeper levels repeat the copy, flag and
                                                ' "Finished Cutstock Quantity" update without the
                                                ' broader cutstock instruction pass.
                                                For Each oSubSubSubAssembly As MultilevelBom In oSubSubAssembly
                                                    If oSubSubSubAssembly.Instructions("RemoveAssembly") Is Nothing Then
                                                        For Each oTempAssembly3 As MultilevelBom In oTempAssembly2
                                                            For Each oPart3 As MultilevelBomPart In oTempAssembly3.Parts
                                                                oNewPart = New MultilevelBomPart
                                                                oNewPart = CopyBOMParts(oNewPart, oPart3)
                                                                oSubSubSubAssembly.Parts.Add(oNewPart)
                                                                oPart3.Instructions.Add(oRemoveInstruction)
                                                                oTempAssembly3.Instructions.Add(oRemoveInstruction)
                                                            Next
                                                            If Not oSubSubSubAssembly.Instructions("Finished Cutstock Quantity") Is Nothing Then
                                                                oSubSubSubAssembly.Instructions("Finished Cutstock Quantity").Value = CStr(dblTotalCutstockQuantity)
                                                            End If
                                                            For Each oSubSubSubSubAssembly As MultilevelBom In oSubSubSubAssembly
                                                                If oSubSubSubSubAssembly.Instructions("RemoveAssembly") Is Nothing Then
                                                                    For Each oTempAssembly4 As MultilevelBom In oTempAssembly3
                                                                        For Each oPart4 As MultilevelBomPart In oTempAssembly4.Parts
                                                                            oNewPart = New MultilevelBomPart
                                                                            oNewPart = CopyBOMParts(oNewPart, oPart4)
                                                                            oSubSubSubSubAssembly.Parts.Add(oNewPart)
                                                                            oPart4.Instructions.Add(oRemoveInstruction)
                                                                            oTempAssembly4.Instructions.Add(oRemoveInstruction)
                                                                        Next
                                                                        If Not oSubSubSubSubAssembly.Instructions("Finished Cutstock Quantity") Is Nothing Then
                                                                            oSubSubSubSubAssembly.Instructions("Finished Cutstock Quantity").Value = CStr(dblTotalCutstockQuantity)
                                                                        End If
                                                                        For Each oSubSubSubSubSubAssembly As MultilevelBom In oSubSubSubSubAssembly
                                                                            If oSubSubSubSubSubAssembly.Instructions("RemoveAssembly") Is Nothing Then
                                                                                For Each oTempAssembly5 As MultilevelBom In oTempAssembly4
                                                                                    For Each oPart5 As MultilevelBomPart In oTempAssembly5.Parts
                                                                                        oNewPart = New MultilevelBomPart
                                                                                        oNewPart = CopyBOMParts(oNewPart, oPart5)
                                                                                        oSubSubSubSubSubAssembly.Parts.Add(oNewPart)
                                                                                        oPart5.Instructions.Add(oRemoveInstruction)
                                                                                        oTempAssembly5.Instructions.Add(oRemoveInstruction)
                                                                                    Next
                                                                                    If Not oSubSubSubSubSubAssembly.Instructions("Finished Cutstock Quantity") Is Nothing Then
                                                                                        oSubSubSubSubSubAssembly.Instructions("Finished Cutstock Quantity").Value = CStr(dblTotalCutstockQuantity)
                                                                                    End If
                                                                                Next
                                                                            End If
                                                                        Next
                                                                    Next
                                                                End If
                                                            Next
                                                        Next
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next
                                End If
                                'moveAndChange instructions - end
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Uses the same wood-part test as the merge: both instructions present and a profile starting
    ''' with a digit. Non-wood assemblies are left unchanged.
    ''' </summary>
    Public Sub AddAssemblyWoodPartsCountInstruction(ByVal oAssembly As MultilevelBom)
        If Not oAssembly.Instructions("Manufacturing Process") Is Nothing And Not oAssembly.Instructions("Profile") Is Nothing Then
            'this is a wood part assembly - add count of parts 
            If oAssembly.Instructions("Profile").Value.Length > 0 AndAlso IsNumeric(oAssembly.Instructions("Profile").Value.Substring(0, 1)) Then
                ' Records the current number of entries in Parts, so the value depends on when
                ' this runs. The grouping routine calls it after filtering. It is always added,
                ' even if an "Assembly Part Count" instruction already exists.
                Dim oWoodPartCountInstruction As New MultilevelBomInstruction("Assembly Part Count", oAssembly.Parts.Count)
                oAssembly.Instructions.Add(oWoodPartCountInstruction)
            End If
        End If
    End Sub
End Class
