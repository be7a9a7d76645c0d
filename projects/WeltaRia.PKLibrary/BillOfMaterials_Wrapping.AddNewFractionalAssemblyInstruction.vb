' Builds bill-of-materials instructions for mull assemblies and their parts, caches SQL lookup
' results, gathers parts from nested assemblies, and records history entries for custom rules.
' AddMullAssemblyInstructions collects question answers from the wrapping groups, the first window
' and each unit in its sub mull group, then copies the resulting instructions down to child
' assemblies. The lookup helpers share one PropertyBag hashtable keyed by SQL text, so a repeated
' query string is answered from memory. The history helpers share an index counter and a context
' stack, which tResetHistoryLog clears and which must be pushed and popped in pairs.
Option Explicit On
Option Strict Off

Imports VB = Microsoft.VisualBasic
Imports System
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports TormeVex.PKComponentsSettings
Imports TormeVex
Imports TormeVex.GeneralMath
Imports System.Data.SqlClient
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.PrehungSharedFunctions
Imports ZALDETIA.CountersinkHelper

Partial Public Class BillOfMaterials_Wrapping
  Inherits WeltaRia.VSAPKLibrary


#Region "Module Level Properties to manage iterations through window lists or nested window lists"

#End Region

#Region "Add Fractional Instructions to the Assemblies and Parts"

  ''' <summary>
  ''' Adds one instruction to the assembly whose name gets the " (Fractional Inches)" suffix and
  ''' whose value is the number as a fraction followed by an inch mark.
  ''' </summary>
  Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal sValue As Single)
    ' Rounds to the nearest 1/64 inch (0.015625), so 2.51 becomes 2 33/64, then appends Chr(34),
    ' the double-quote inch symbol.
    Dim strLookup As String = CType(ConvertDecimalToFraction(sValue, 0.015625, GeneralMath.RoundDirection.Nearest), String) & Chr(34)
    ' Only one leading space is removed, so the stored value starts with the number itself.
    If strLookup.StartsWith(" ") Then strLookup = strLookup.Remove(0, 1)
    oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strLookup))
  End Sub
  ''' <summary>
  ''' Ensures the part has the named instruction and returns that instruction from the part's own
  ''' collection, whether it was found there or just added.
  ''' </summary>
  Private Function AddNewPartInstruction(ByVal MullPart As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal defaultValue As String) As MultilevelBomInstruction
    ' When the part already has the instruction, it is replaced only if its current value is empty
    ' and a non-empty default was supplied; otherwise the existing value is kept.
    If MullPart.Instructions(instruction) Is Nothing Then
      MullPart.Instructions.Add(New MultilevelBomInstruction(instruction, defaultValue))
    Else
      If MullPart.Instructions(instruction).Value = "" AndAlso defaultValue <> String.Empty Then
        MullPart.Instructions(instruction).Value = defaultValue
      End If
    End If

    'T74340 - Need to add FI for the PAT Review application
    If ((instruction = "Cut Length") _
      Or (instruction = "Mull Width") _
      Or (instruction = "Part Length") _
      Or (instruction = "Part Width") _
      Or (instruction = "Part Thickness") _
      Or (instruction = "Build Width")) _
      And IsNumeric(defaultValue) Then

      ' Only the listed dimension names with a numeric default get a second, fractional-inch
      ' instruction, and that step is handed to AddBomFractionalInstruction along with the
      ' assembly.
      AddBomFractionalInstruction(MullPart, oAssembly, instruction & " (Fractional Inches)", defaultValue)
    End If

    ' The value returned reflects any default written above, so callers can read or change it
    ' directly.
    Return (MullPart.Instructions(instruction))
  End Function

  ''' <summary>
  ''' Returns a new list, not attached to any BOM, holding both bevels and the edge angles that
  ''' BOM_ConvertBevelToAngle derives from them, in the order Bevel 1, Bevel 2, Edge Angle 1, Edge
  ''' Angle 2.
  ''' </summary>
  Private Function AddBevelAndEdgeAngleInstructions(ByVal sBevel1 As Single, ByVal sBevel2 As Single) As MultilevelBomInstructionList
    Dim iList As New MultilevelBomInstructionList
    iList.Add(New MultilevelBomInstruction("Bevel 1", sBevel1))
    iList.Add(New MultilevelBomInstruction("Bevel 2", sBevel2))
    iList.Add(New MultilevelBomInstruction("Edge Angle 1", BOM_ConvertBevelToAngle(sBevel1)))
    iList.Add(New MultilevelBomInstruction("Edge Angle 2", BOM_ConvertBevelToAngle(sBevel2)))
    Return (iList)
  End Function


  ''' <summary>
  ''' Fills the mull assembly's instructions in three passes over question groups, then adds
  ''' combined per-unit notes, and finally pushes every instruction down to each child assembly that
  ''' lacks one of the same name.
  ''' </summary>
  Private Sub AddMullAssemblyInstructions(ByVal common As AVSACommon, ByVal oMullAssembly As MultilevelBom)
    Dim SMG As MullHelpers.SubMullGroup
    ' The sub mull group is taken from the first window, so common.Windows must hold at least one
    ' window before this is called.
    SMG = MullHelpers.GetSMGFromWindow(common.Windows(0))

    Dim sWhichBom As String = oMullAssembly.Name
    Dim q As Question
    ' First pass: the wrapping groups. "Overall Dimensions" is handled by numeric value and every
    ' other group by its selected answer.
    For Each g As QuestionGroup In common.WrappingQuestionGroups
      Select Case g.Name
        ' Only visible questions with a value above zero are added, and each of them yields both a
        ' decimal instruction and a fractional-inch one built the same way as in
        ' AddNewFractionalAssemblyInstruction.
        Case "Overall Dimensions"
          For Each gq As Question In g.Questions
            Dim oM As MultilevelBomInstruction
            If gq.CurrentFloatValue > 0 And gq.Visible Then
              Dim sQuestionLookupName = gq.DisplayName
              oM = New MultilevelBomInstruction(sQuestionLookupName, gq.CurrentFloatValue.ToString())
              oMullAssembly.Instructions.Add(oM)

              If IsNumeric(gq.CurrentFloatValue) Then
                Dim sQuestionFindAttributeLookup As String
                ' Uses the same 1/64-inch rounding and inch mark as above, but any leading space
                ' is left in place.
                sQuestionFindAttributeLookup = CType(ConvertDecimalToFraction(gq.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest), String) & Chr(34)

                Dim oM2 As New MultilevelBomInstruction(sQuestionLookupName & " (Fractional Inches)", sQuestionFindAttributeLookup)
                oMullAssembly.Instructions.Add(oM2)
              End If
            End If
          Next
        ' A visible question with an answer is added under its display name only when the "219"
        ' attribute lookup for that name against the first window contains "Mull".
        Case Else
          For Each q In g.Questions
            Dim oM As MultilevelBomInstruction
            If Not (q.CurrentAnswer Is Nothing) And q.Visible Then
              Dim sQuestionLookupName = q.DisplayName
              oM = New MultilevelBomInstruction(sQuestionLookupName, q.CurrentAnswer.DisplayName)

              Dim sQuestionFindAttributeLookup As String
              ' This pass does not check for an existing instruction of the same name, so a
              ' repeated display name adds another entry.
              sQuestionFindAttributeLookup = CommonConstants.PK_LookupAttribute(common.Windows(0), "219", sQuestionLookupName, "-", "-")
              If sQuestionFindAttributeLookup.Contains("Mull") Then
                oMullAssembly.Instructions.Add(oM)
              End If
            End If
          Next
      End Select
    Next
    ' Second pass: only the first window's "Species-Finish-Color" group, filtered by the same
    ' "Mull" lookup test.
    For Each g As QuestionGroup In common.Windows(0).QuestionGroups
      If Not g Is Nothing Then
        Select Case g.Name
          Case "Species-Finish-Color"
            For Each q In g.Questions
              Dim oM As MultilevelBomInstruction
              If Not (q.CurrentAnswer Is Nothing) And q.Visible Then
                Dim sQuestionLookupName As String
                Dim sQuestionFindAttributeLookup As String
                sQuestionLookupName = q.DisplayName
                sQuestionFindAttributeLookup = CommonConstants.PK_LookupAttribute(common.Windows(0), "219", sQuestionLookupName, "-", "-")
                If sQuestionFindAttributeLookup.Contains("Mull") Then
                  oM = New MultilevelBomInstruction(q.DisplayName, q.CurrentAnswer.DisplayName)
                  oMullAssembly.Instructions.Add(oM)
                End If
              End If
            Next
        End Select
      End If
    Next
    ' Third pass: the "Internal Use" group of every unit in the sub mull group, with the lookup
    ' run against that unit rather than the first window.
    For iWid As Integer = 0 To SMG.WIDs.Count - 1
      For Each g As QuestionGroup In SMG.WIDs(iWid).QuestionGroups
        If Not g Is Nothing Then
          Select Case g.Name
            Case "Internal Use"
              For Each q In g.Questions
                Dim oM As MultilevelBomInstruction
                If Not (q.CurrentAnswer Is Nothing) And q.Visible Then
                  Dim sQuestionLookupName As String
                  Dim sQuestionFindAttributeLookup As String
                  sQuestionLookupName = q.DisplayName
                  sQuestionFindAttributeLookup = CommonConstants.PK_LookupAttribute(SMG.WIDs(iWid), "219", sQuestionLookupName, "-", "-")
                  If sQuestionFindAttributeLookup.Contains("Mull") Then
                    oM = New MultilevelBomInstruction(q.DisplayName, q.CurrentAnswer.DisplayName)
                    ' Units often share question names, so only the first unit's answer for a
                    ' given name is kept and later duplicates are skipped.
                    If oMullAssembly.Instructions(oM.Name) Is Nothing Then
                      oMullAssembly.Instructions.Add(oM)
                    End If
                  End If
                End If
              Next
          End Select
        End If
      Next
    Next

    'Tweaking code to get the Price List form bom to produce the accessories notes that we desire.
    Dim sShippingNotes As String = ""
    Dim sMullingNotes As String = ""
    Dim sFinalAssemblyNotes As String = ""
    Dim sAccessoryNotes As String = ""

    ' TRACK down and add in any special notes (Accessory notes in this case, but, they can be any note, <=255 chars total)
    For c As Integer = 0 To SMG.WIDs.Count - 1
      ' Units without an "Internal Use" group are skipped, but their index still counts toward the
      ' "Unit n" numbering below.
      If Not SMG.WIDs(c).QuestionGroups("Internal Use") Is Nothing Then
        If Not SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Accessories Notes") Is Nothing Then
          Dim ANq As Question = SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Accessories Notes")
          ' Each visible, non-empty note is appended with a 1-based unit label; notes on units 0
          ' and 2 give "/Unit 1:text/Unit 3:text" before the leading slash is removed below.
          If Not ANq.CurrentStringValue = "" And ANq.Visible Then
            'Formatting to read clean in the BOM when multiple WIDS have notes
            sAccessoryNotes &= "/" & "Unit " & (c + 1) & ":" & ANq.CurrentStringValue
          End If
        End If
        If Not SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Mulling Notes") Is Nothing Then
          Dim MNq As Question = SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Mulling Notes")
          If Not MNq.CurrentStringValue = "" And MNq.Visible Then
            sMullingNotes &= "/" & "Unit " & (c + 1) & ":" & MNq.CurrentStringValue
          End If
        End If
        If Not SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Final Assembly Notes") Is Nothing Then
          Dim FAq As Question = SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Final Assembly Notes")
          If Not FAq.CurrentStringValue = "" And FAq.Visible Then
            sFinalAssemblyNotes &= "/" & "Unit " & (c + 1) & ":" & FAq.CurrentStringValue
          End If
        End If
        If Not SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Shipping Notes") Is Nothing Then
          Dim SNq As Question = SMG.WIDs(c).QuestionGroups("Internal Use").Questions("Shipping Notes")
          If Not SNq.CurrentStringValue = "" And SNq.Visible Then
            sShippingNotes &= "/" & "Unit " & (c + 1) & ":" & SNq.CurrentStringValue
          End If
        End If
      End If
    Next

    ' Each combined note is added only when it is non-empty and the assembly does not already have
    ' an instruction of that name; the first "/" is removed, leaving "Unit 1:text/Unit 3:text".
    If oMullAssembly.Instructions("Accessory Notes (Applied to Each Selected Unit)") Is Nothing And sAccessoryNotes <> "" Then
      If sAccessoryNotes.StartsWith("/") Then sAccessoryNotes = sAccessoryNotes.Remove(0, 1)
      Dim MullInstructionsAccessoryNotes As New MultilevelBomInstruction("Accessory Notes (Applied to Each Selected Unit)", sAccessoryNotes)
      oMullAssembly.Instructions.Add(MullInstructionsAccessoryNotes)
    End If

    If oMullAssembly.Instructions("Mulling Notes (Applied to Each Selected Unit)") Is Nothing And sMullingNotes <> "" Then
      If sMullingNotes.StartsWith("/") Then sMullingNotes = sMullingNotes.Remove(0, 1)
      Dim MullInstructionsMullNotes As New MultilevelBomInstruction("Mulling Notes (Applied to Each Selected Unit)", sMullingNotes)
      oMullAssembly.Instructions.Add(MullInstructionsMullNotes)
    End If

    If oMullAssembly.Instructions("Final Assembly Notes (Applied to Each Selected Unit)") Is Nothing And sFinalAssemblyNotes <> "" Then
      If sFinalAssemblyNotes.StartsWith("/") Then sFinalAssemblyNotes = sFinalAssemblyNotes.Remove(0, 1)
      Dim MullInstructionsFinalAssemblyNotes As New MultilevelBomInstruction("Final Assembly Notes (Applied to Each Selected Unit)", sFinalAssemblyNotes)
      oMullAssembly.Instructions.Add(MullInstructionsFinalAssemblyNotes)
    End If

    If oMullAssembly.Instructions("Shipping Notes (Applied to Each Selected Unit)") Is Nothing And sShippingNotes <> "" Then
      If sShippingNotes.StartsWith("/") Then sShippingNotes = sShippingNotes.Remove(0, 1)
      Dim InscructionsShippingNotes As New MultilevelBomInstruction("Shipping Notes (Applied to Each Selected Unit)", sShippingNotes)
      oMullAssembly.Instructions.Add(InscructionsShippingNotes)
    End If

    ' Copies each assembly instruction to every sub-assembly enumerated directly from
    ' oMullAssembly, skipping any name the sub-assembly already has, so values set on a child win
    ' over the parent's.
    For Each ins As MultilevelBomInstruction In oMullAssembly.Instructions
      For Each oBom As MultilevelBom In oMullAssembly
        If oBom.Instructions(ins.Name) Is Nothing Then
          oBom.Instructions.Add(ins)
        End If
      Next
    Next
  End Sub

#End Region

#Region "BOM Datalookup Helper Functions (Improve Performance when multiple parts have the same datalookup functions)"
  ''' <summary>
  ''' Returns the named column from the first non-Nothing row of the query result, or "" when there
  ''' is no table, no rows or a DBNull value.
  ''' </summary>
  Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String
    Dim sReturn As String = ""
    Dim dt As DataTable = Nothing
    FillAttributeDataset(sqlStatement, dt)
    If dt Is Nothing Then Return sReturn
    For Each dRow As DataRow In dt.Rows
      If Not (dRow Is Nothing) Then
        ' The loop exits after the first usable row even when its value is DBNull, so later rows
        ' are never checked.
        If Not IsDBNull(dRow(WhichAttr)) Then sReturn = dRow(WhichAttr)
        Exit For
      End If
    Next
    Return sReturn
  End Function

  ''' <summary>
  ''' Sets oDT from the cache when the SQL text is already stored; otherwise it runs the query,
  ''' takes its first table and caches whatever oDT then holds under that SQL text.
  ''' </summary>
  Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
    Dim DataSetNotFound = True
    Dim oHashtableEntry As Object = GetDataSet(strSQL)
    If Not (IsNothing(oHashtableEntry)) Then
      Try
        ' Under Option Strict Off this is a late-bound conversion, so a cached entry that is not a
        ' DataTable fails here, the error is ignored and the query is run again.
        oDT = oHashtableEntry
        DataSetNotFound = False
      Catch ex As Exception

      End Try
    End If

    ' A query with no tables leaves oDT unchanged, and a cached Nothing reads back as not found,
    ' so such a query is re-executed on every call.
    If DataSetNotFound = True Then
      Dim moPKDA As New PKDataAccess(Me)
      Dim dsTemp As DataSet
      dsTemp = moPKDA.ExecuteQuery(strSQL)
      If Not (dsTemp Is Nothing) Then

        If dsTemp.Tables.Count > 0 Then
          oDT = dsTemp.Tables(0)
        End If
      End If
      ' The key is the exact SQL string, so statements that differ only in spacing or case are
      ' cached separately.
      AddToPropertyBag(PropertyBag, strSQL, oDT)
    End If
  End Sub

  ''' <summary>
  ''' Looks up the cached entry for the given SQL text in PropertyBag and returns Nothing when there
  ''' is none.
  ''' </summary>
  Private Function GetDataSet(ByVal Model As String) As Object
    Dim oReturn As Object
    Dim Params(1) As Object
    Dim Caller As String = "FindProperty"
    Params(0) = PropertyBag
    Params(1) = Model
    oReturn = FindProperty(PropertyBag, Model)
    Return oReturn
  End Function

  ''' <summary>
  ''' Overwrites an existing key instead of adding it, because Hashtable.Add throws on a duplicate
  ''' key.
  ''' </summary>
  Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)

    If APropertyBag.Contains(Key) Then
      APropertyBag.Item(Key) = Value
    Else
      APropertyBag.Add(Key, Value)
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when the bag is Nothing or the key is absent, because the Hashtable indexer
  ''' yields Nothing for a missing key.
  ''' </summary>
  Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
    Dim oReturn As Object = Nothing
    If Not IsNothing(APropertyBag) Then
      oReturn = APropertyBag.Item(FindKey)
    End If
    Return oReturn
  End Function

#End Region

#Region "Get Parts Listed in the BOM"
  'Recursively loops through the Parts collection of an assembly  and each existing sub-assembly to generate a list of all parts contained within the MLB
  Private Function GetAllParts(ByVal oMLB As MultilevelBom) As MultilevelBomPartList
    ' Direct parts come first, then each sub-assembly's full list, depth first; parts p1 on A, p2
    ' on child B and p3 on B's child C give p1, p2, p3.
    Dim oList As New MultilevelBomPartList
    oList.AddRange(oMLB.Parts)
    Dim SubAssem As MultilevelBom
    Dim tmpList As MultilevelBomPartList
    ' Iterating the BOM itself enumerates its sub-assemblies, and the recursion ends at assemblies
    ' that have none.
    For Each SubAssem In oMLB
      tmpList = GetAllParts(SubAssem)
      If Not tmpList Is Nothing AndAlso tmpList.Count > 0 Then
        oList.AddRange(tmpList)
      End If
    Next
    Return oList
  End Function

#End Region

#Region "Custom Script Specific History LOgging Functions"

#Region "Milenix - Only Functions/Members"

  ''' <summary>
  ''' Gates tAddHistoryEntry; while False, entries are dropped and the index counter does not
  ''' advance.
  ''' </summary>
  Public Property tHistoryEnabled() As Boolean
    Get
      Return tm_bHistoryEnabled
    End Get
    Set(ByVal Value As Boolean)
      tm_bHistoryEnabled = Value
    End Set
  End Property

  ''' <summary>
  ''' History is enabled only when DataAccess.DebugMode is on, and the index is set to -1 so the
  ''' next recorded entry gets index 0.
  ''' </summary>
  Protected Sub tResetHistoryLog()
    tHistoryEnabled = DataAccess.DebugMode
    tm_oContextStack.Clear()
    tm_oCurrentHistoryContext = Nothing
    tm_iHistoryIndex = -1
  End Sub

  'Any history entries added will be added as children to the context specified
  Protected Sub tSetHistoryContext(ByVal context As IPkScriptHistory)
    ' The previous context, which may be Nothing, is saved so that tRestoreHistoryContext can
    ' return to it; each call must be matched by one restore.
    tm_oContextStack.Push(tm_oCurrentHistoryContext)
    tm_oCurrentHistoryContext = context
  End Sub

  ''' <summary>
  ''' Pops whatever the matching tSetHistoryContext pushed, so calling it without a matching set
  ''' leaves the stack out of step.
  ''' </summary>
  Protected Sub tRestoreHistoryContext()
    'Restore back to the context of the last context
    tm_oCurrentHistoryContext = tm_oContextStack.Pop
  End Sub

  ''' <summary>
  ''' Entries are dropped when history is off or the context is Nothing, so indices run without gaps
  ''' across recorded entries only.
  ''' </summary>
  Protected Sub tAddHistoryEntry(ByVal entry As IPkScriptHistoryEntry, ByVal context As TormeVex.IPkScriptHistory)
    If tHistoryEnabled AndAlso Not context Is Nothing Then
      ' The counter is shared by all contexts, so the index gives the global order of recording
      ' rather than the position within one context.
      tm_iHistoryIndex = tm_iHistoryIndex + 1
      entry.Index = tm_iHistoryIndex
      context.AddHistoryEntry(entry)
    End If
  End Sub
  'Uses current history context if none given
  Protected Sub tAddHistoryEntry(ByVal entry As IPkScriptHistoryEntry)
    ' Uses whatever context tSetHistoryContext last set, so entries are lost when no context has
    ' been set since the last reset.
    tAddHistoryEntry(entry, tm_oCurrentHistoryContext)
  End Sub

#Region "Certainty Enssential History Log Functions"

  ''' <summary>
  ''' Builds a generic entry and records it in the current history context; the value argument
  ''' becomes the entry's Action text.
  ''' </summary>
  Protected Sub tAddHistoryLogEntryStandardValueRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As WeltaRia.PKLibrary.BillOfMaterials_Wrapping.tBomHistoryActions, ByVal target As WeltaRia.PKLibrary.BillOfMaterials_Wrapping.tBomHistoryTargets, ByVal value As String)
    tAddHistoryEntry(tGetGenericValueHistoryEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, value))
  End Sub

  ''' <summary>
  ''' Source defaults to "CustomCode" and is replaced by fixed text for rule IDs 0 to 3; empty ID
  ''' strings leave the matching fields unset.
  ''' </summary>
  Private Function tGetGenericValueHistoryEntry(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As WeltaRia.PKLibrary.BillOfMaterials_Wrapping.tBomHistoryActions, ByVal target As WeltaRia.PKLibrary.BillOfMaterials_Wrapping.tBomHistoryTargets, ByVal actionDescription As String) As TormeVex.BomHistoryEntry
    Dim genericRuleEntry As New TormeVex.BomHistoryEntry
    genericRuleEntry.RuleID = ruleID
    genericRuleEntry.Value = returnValue
    genericRuleEntry.Source = "CustomCode"
    If ruleID = 0 Then
      genericRuleEntry.Source = "PK268-Put in Name here..."
    ElseIf ruleID = 1 Then
      genericRuleEntry.Source = "PK268-Put in Name here..."
    ElseIf ruleID = 2 Then
      genericRuleEntry.Source = "PK268-Put in Name her...."
    ElseIf ruleID = 3 Then
      genericRuleEntry.Source = "PK268-"
    End If
    'One of the three, minimum, must be given a value
    If instructionID <> "" Then genericRuleEntry.Instruction = instructionID
    If assemblyID <> "" Then genericRuleEntry.Assembly = assemblyID
    If partID <> "" Then genericRuleEntry.Part = partID
    If routingCodeID <> "" Then genericRuleEntry.RoutingCode = routingCodeID
    ' Action receives the description string, and the action and target enum arguments are not
    ' stored on the entry.
    genericRuleEntry.Action = actionDescription
    Return genericRuleEntry
  End Function

#End Region

#End Region

#End Region


#Region "Classes Used to Define/Group Logical Behavior WITHIN this DLL"

  ''' <summary>
  ''' Holds per-segment flags that start False and a brickmould filler size that starts at 0, all
  ''' filled in by the caller.
  ''' </summary>
  Private Class clsWoodAddExteriorCasingParts_SegPartInfo
    Public bRunSeg As Boolean = False
    Public bIsAllDoorSill As Boolean = False
    Public bRunSillNosing As Boolean = False
    Public bRunCasing As Boolean = False
    Public bRunBackband As Boolean = False
    Public bRunNailFinFrame As Boolean = False
    Public bRunNailFinCasing As Boolean = False
    Public bRunSpreadMullFiller As Boolean = False
    Public bRunTrimHolder As Boolean = False
    Public bRunDripCapFrame As Boolean = False
    Public bRunDripCapCasing As Boolean = False
    Public bRunShippingCoverFrame As Boolean = False
    Public bRunBrickmouldFiller As Boolean = False
    Public sBrickmouldFiller As Single = 0
  End Class

  ''' <summary>
  ''' Per-window flags and settings, with a base jamb depth of 0 and an empty profile string until
  ''' assigned.
  ''' </summary>
  Private Class clsMilenixWoodXJBInfoWindow
    Public bAcceptsAdapter As Boolean = False
    Public bAcceptsAdapter_AssignedToWindow As Boolean = False
    Public bTwoPieceFrame As Boolean = False
    Public bTwoPieceFrame_ForceIfMull As Boolean = False
    Public bTwoPieceFrame_AssignedToWindow As Boolean = False
    Public bBoxedIndividually As Boolean = False
    Public bFrameAllocatedJambs As Boolean = False
    Public sBaseJambDepth As Single = 0
    Public strUnitProfileWithPrefix As String = String.Empty
  End Class

  ''' <summary>
  ''' Pairs a named window list, created empty, with an optional parent list that is Nothing until
  ''' set.
  ''' </summary>
  Private Class clsMilenixWoodXJBInfoWindowList
    Public oWList As WeltaRia.WindowList = New WeltaRia.WindowList
    Public strWListName As String = String.Empty
    Public oParentWList As WeltaRia.WindowList = Nothing
  End Class

  ''' <summary>
  ''' Groups an assembly with the common object its parts are built from; both start as Nothing.
  ''' </summary>
  Private Class clsMilenixWoodXJBInfoAssembyWithParts
    Public oAssembly As MultilevelBom
    Public oCommon As AVSACommon
  End Class

  ''' <summary>
  ''' Identifies a filler by window, segment index and type string, starting at Nothing, 0 and
  ''' empty.
  ''' </summary>
  Private Class clsMilenixWoodXJBInfoFillers
    Public oWindow As AWindow = Nothing
    Public iSegIndex As Integer = 0
    Public strFillerType As String = String.Empty
  End Class

#End Region

#Region "Helper Functions for BOM Integrity Checking"

  ''' <summary>
  ''' Groups the settings for one extension jamb or adapter group; dimensions start at 0, flags
  ''' start False and a new CompSettings is created.
  ''' </summary>
  Private Class clsExtensionJambAndAdapterSettings
    Public GroupName As String = String.Empty
    Public Profile As String = String.Empty
    Public PartWidth As Single = 0
    Public FaceWidth As Single = 0
    Public ExteriorDepthOffset As Single = 0
    Public CompSettings As New CompSettings
    Public AddToFrame As Boolean = False
    Public AddKerf As Boolean = False
  End Class


#End Region

#Region "Milenix - Steel Mull Details"

  ''' <summary>
  ''' Shared state for steel mull calculations: the mull and its sub mull group, the window lists
  ''' for surface A, surface B and all windows, the dimensions and offsets, and flags for knee
  ''' walls, ends, heavy panels and product lines.
  ''' </summary>
  Private Class Milenix_SteelMullDetails_Variables
    Public oMull As Mull = Nothing
    Public oSMG As MullHelpers.SubMullGroup = Nothing
    Public oWList_SurfaceA As New WindowList
    Public oWList_SurfaceB As New WindowList
    Public oWList_All As New WindowList
    Public sMullDepth As Single = 0
    Public sMullThickness As Single = 0
    Public sSteelThickness As Single = 0
    Public sSteelThicknessOffset As Single = 0
    Public sMullStart As Single = 0
    Public sMullEnd As Single = 0
    Public sMullStartAddOn As Single = 0
    Public sMullEndAddOn As Single = 0
    Public sMullStartOffset As Single = 0
    Public sMullEndOffset As Single = 0
    Public sMullLength As Single = 0
    Public bIsTackCountersinkOnSurfaceA As Boolean = False
    Public bIsKneeWall As Boolean = False
    Public bKneeWallOnSurfaceA_End1 As Boolean = False
    Public bKneeWallOnSurfaceA_End2 As Boolean = False
    Public bKneeWallOnSurfaceB_End1 As Boolean = False
    Public bKneeWallOnSurfaceB_End2 As Boolean = False
    Public bKneeWall_End1_HolesApplied As Boolean = False
    Public bKneeWall_End2_HolesApplied As Boolean = False
    Public bEndsWithinMull_End1 As Boolean = False
    Public bEndsWithinMull_End2 As Boolean = False
    Public bIsSteelForHeavyPanel134 As Boolean = False
    Public bIsSteelForHeavyPanel218 As Boolean = False
    Public bIsAnyTrueVL As Boolean = False
    Public SMG_bIsAllTrueVL As Boolean = False
    Public SMG_bIsAllVLComp As Boolean = False
    Public SMG_bIsAllUltra As Boolean = False
    Public SMG_bIsAllClassic As Boolean = False
    Public SMG_bIsAllHeritage As Boolean = False
  End Class

#End Region

End Class
