' Builds one bill-of-materials part with its instructions and can attach it to an assembly. The
' part data comes from one of three places: a special-order hardware lookup, the answers in a
' custom question list, or a part number the caller supplies. CreatePartByLookup collects
' everything into the caller's instruction list, which is shared state, and fills in default
' instructions. It then creates the part and copies each instruction onto it, adding a
' fractional-inch companion for numeric size and location values. At the end it empties the list.
' The two helpers pick visible questions from a group by backend-name prefix and turn a question
' list into instructions on a part.
#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.AppDomain
Imports System.Reflection
Imports System.Environment
Imports System.Data
Imports System.Math

Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.WindowClassLibrary
Imports TormeVex.GeneralMath
Imports TormeVex.GeneralFunctions
Imports TormeVex.MultilevelBomInstructionList
Imports TormeVex.MultilevelBom
Imports TormeVex.MultilevelBomPart
Imports TormeVex.MultilevelBomInstruction
Imports WeltaRia
Imports WeltaRia.HtmlGeneralFunctions
Imports WeltaRia.QuestionTypes
Imports WeltaRia.QuestionList
Imports WeltaRia.Question
Imports WeltaRia.QuestionAnswerData
Imports WeltaRia.QuestionGroup
Imports WeltaRia.QuestionGroupTypes
Imports WeltaRia.AVSALibrary
Imports WeltaRia.Zones

Imports NetGroundRules.GarrilinBackEndFunctions.CSSharedFunctions
Imports NetGroundRules.GarrilinBackEndFunctions.CSStaticFunctions
Imports NetGroundRules.GarrilinBackEndFunctions.MapGenerationAndProcessing
Imports NetGroundRules.GarrilinBackEndFunctions.MapGenerationAndProcessingFunctions

Imports ZALDETIA.GarrilinFrontEndFunctions

#End Region
Partial Public Class BillOfMaterials_Hardware_Misc
  Inherits VSAPKLibrary


  ''' <summary>
  ''' An empty strPartID selects the lookup path, where strPartClass becomes the base part ID.
  ''' Callers can place the price and description addon instructions in oInstructionList beforehand,
  ''' and the method removes them before they reach the part.
  ''' </summary>
  Public Sub CreatePartByLookup(ByVal oAssembly As TormeVex.MultilevelBom, ByVal strPartClass As String, ByVal strFamilyID As String, ByVal strPartID As String, ByVal strPartDescription As String, ByVal sPartValue As Single, Optional ByVal strColor As String = "", _
    Optional ByVal strPartType As String = "", Optional ByVal strProductSequence As String = "", Optional ByRef oInstructionList As MultilevelBomInstructionList = Nothing, Optional ByVal oCustomQuestionList As QuestionList = Nothing)
#Region " Begin code"
    ' Because the list is ByRef, the caller's variable receives this new list, and it is empty
    ' again once the method ends.
    If (oInstructionList Is Nothing) Then
      oInstructionList = New MultilevelBomInstructionList()
    End If
    ' An empty list lets the question loop on the non-special-order path run without a null check.
    If (oCustomQuestionList Is Nothing) Then
      oCustomQuestionList = New QuestionList()
    End If
    Dim isQuestionListFromPartLookup As Boolean = False
    Dim isSpecialOrderHardware As Boolean = False
    Dim isUnitOfMeasureLinearFeet As Boolean = False
    Dim newPart As MultilevelBomPart
    ' The table starts empty so the dispose near the end has a table even when no lookup runs. The
    ' lookup calls below replace this table.
    Dim dtFromItemMasters As New DataTable
    '#1 do try lookup
#End Region
    ' Special-order hardware is looked up by family ID and description.
    If (strPartID = "") Then 'then lookup

      ' Each Vendor column found later appends a suffix, so class "HW" with vendor "V1" becomes
      ' part ID "HW-V1".
      strPartID = strPartClass
      dtFromItemMasters = CSSharedFunctions.BOM_GetSpecialOrderHardware(Me.LibraryObject, strFamilyID, strPartDescription)
      ' Any matching row marks the part as special order, and only the first row is read.
      If dtFromItemMasters.Rows.Count > 0 Then
        isSpecialOrderHardware = True
        ' These defaults go into the EDI instructions whenever the lookup row leaves a value
        ' empty.
        Dim strTempVendorPartNumber As String = "N/A"
        Dim strTempEDIDescription As String = strPartDescription
        Dim strTempEDIColor As String = "N/A"
        Dim strTempEDIPrice As String = "0.01"
        Dim strTempEDIProductSequence As String = "UNKNOWN - CHECK: Part Lookup"
        ' Both "-" and an empty string mean no color was given.
        If Not (strColor = "-" Or strColor = "") Then
          strTempEDIColor = strColor
        End If
        If Not (strProductSequence = "-" Or strProductSequence = "") Then
          strTempEDIProductSequence = strProductSequence
        End If
        Dim sqlrDR As DataRow = dtFromItemMasters.Rows(0)
        For intIndex As Integer = 0 To dtFromItemMasters.Columns.Count - 1
          Dim strData As String
          strData = "" 'from sqlrDT column, row 0
          Dim objTempFromDBValue As Object = sqlrDR(intIndex)
          ' Null and DBNull cells both become empty strings, so later comparisons with "" work the
          ' same for each.
          If objTempFromDBValue IsNot Nothing AndAlso Not IsDBNull(objTempFromDBValue) Then
            strData = CStr(objTempFromDBValue)
          End If
          Select Case dtFromItemMasters.Columns(intIndex).ColumnName
            Case "Vendor"
              strPartID = strPartID & "-" & strData
            Case "Vendor Part Number"
              ' The instruction is added even when the value is empty. In that case the EDI vendor
              ' part number keeps its "N/A" default.
              oInstructionList.Add(New MultilevelBomInstruction("Vendor Part Number", strData))
              If strData <> "" Then strTempVendorPartNumber = strData
            Case "Vendor Lead Time"
              ' A non-numeric lead time counts as 0, and Ceiling rounds fractions up, so 2.3
              ' becomes 3.
              If Not IsNumeric(strData) Then strData = "0"
              oInstructionList.Add(New MultilevelBomInstruction("Purchased Leadtime", Ceiling(CSng(strData))))
            Case "Price"
              ' A missing, non-numeric or zero price falls back to the 0.01 default.
              If IsNumeric(strData) AndAlso CDec(strData) <> 0 Then
                Dim dPrice As Decimal
                Dim dAdder As Single
                dPrice = CDec(strData)
                '#2020 if there is a price addon at SSHP, add it in
                dAdder = GetInstructionValues_Numeric(oInstructionList.Item("BOM_SpecialOrderHardwarePriceAddon"))
                ' The addon is added in Single precision, so a price of 12.5 with an addon of 1.25
                ' gives 13.75.
                dPrice = CSng(dPrice) + dAdder
                ' A price with at most two decimals is shown with exactly two, so 13.5 becomes
                ' "13.50". A price with more decimals keeps its full string and is not rounded.
                If CDbl(dPrice) = CDbl(FormatNumber(dPrice, 2)) Then
                  strData = FormatNumber(dPrice, 2)
                Else
                  strData = CStr(dPrice)
                End If
              Else
                strData = "0.01" 'default
              End If
              ' Price and Cost get the same value.
              oInstructionList.Add(New MultilevelBomInstruction("Price", CStr(strData)))
              oInstructionList.Add(New MultilevelBomInstruction("Cost", CStr(strData)))
              If strData <> "" Then strTempEDIPrice = strData
          End Select
        Next
        '#1 create part description
        Dim strPartAddonDescription As String = GetInstructionValues(oInstructionList.Item("BOM_SpecialOrderHardwareDescriptionAddon"))
        ' The addon is added in parentheses to both descriptions, so "Hinge" with "Brass" becomes
        ' "Hinge (Brass)".
        If strPartAddonDescription <> "" Then
          strPartDescription = strPartDescription & " (" & strPartAddonDescription & ")"
          strTempEDIDescription = strTempEDIDescription & " (" & strPartAddonDescription & ")"
        End If
        '#1 set final strings for POY purposes
        Dim strTempPurchaseDescription As String = strPartDescription
        ' The vendor part number is appended only when it is a real value, giving for example
        ' "Hinge (Brass), 123-A".
        If Not (strTempVendorPartNumber = "" Or strTempVendorPartNumber = "N/A") Then
          strTempPurchaseDescription = strTempPurchaseDescription & ", " & strTempVendorPartNumber
        End If
        If Not (oInstructionList.Item("Keyed Alike") Is Nothing) Then
          ' Only these two Keyed Alike answers add the suffix; any other answer leaves the
          ' description unchanged.
          Select Case oInstructionList.Item("Keyed Alike").Value
            Case "Keyed Alike Within Product Line", "Keyed Alike Across Product Lines"
              strTempPurchaseDescription = strTempPurchaseDescription & ", Keyed Alike"
          End Select
        End If
        ' All six of these instructions are added on this path, using the defaults when the lookup
        ' row lacked data.
        oInstructionList.Add(New MultilevelBomInstruction("PurchaseDescription", strTempPurchaseDescription))
        oInstructionList.Add(New MultilevelBomInstruction("EDI Vendor Part Number", strTempVendorPartNumber))
        oInstructionList.Add(New MultilevelBomInstruction("EDI Part Description", strTempEDIDescription))
        oInstructionList.Add(New MultilevelBomInstruction("EDI Color", strTempEDIColor))
        oInstructionList.Add(New MultilevelBomInstruction("EDI Product Sequence", strTempEDIProductSequence))
        oInstructionList.Add(New MultilevelBomInstruction("EDI Price", strTempEDIPrice))
      Else
        ' With no lookup match, the answers to the custom questions supply the vendor data, and
        ' the part is still flagged special order further down.
        isQuestionListFromPartLookup = True
        Dim strPurchaseDescription As String = strPartDescription
        For Each qCustomQ As Question In oCustomQuestionList
          If Not qCustomQ Is Nothing AndAlso qCustomQ.Visible = True Then
            Dim oInstructionValue As String = ""
            Dim instructionName As String = ""
            ' The first question in the list is read as the manufacturer. Its text only extends
            ' the purchase description and never becomes an instruction.
            If qCustomQ Is oCustomQuestionList(0) Then 'manufacturer
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then 'should be a text list by part
                strPurchaseDescription = strPurchaseDescription & ", " & qCustomQ.CurrentStringValue
              End If
            ElseIf qCustomQ.BackendName.Contains("Approval Comments") Then 
              instructionName = "Approval Comments"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then
                oInstructionValue = qCustomQ.CurrentStringValue
              End If
            ElseIf qCustomQ.BackendName.Contains("Vendor Part#") Then
              instructionName = "Vendor Part Number"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then
                oInstructionValue = qCustomQ.CurrentStringValue
              End If
            ElseIf qCustomQ.BackendName.Contains("Quote# from Vendor") Then
              instructionName = "Vendor Quote Number"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then
                oInstructionValue = qCustomQ.CurrentStringValue
                If oInstructionValue <> "" Then
                  strPurchaseDescription = strPurchaseDescription & ", Quote # " & qCustomQ.CurrentStringValue
                End If
              End If
            ElseIf qCustomQ.BackendName.Contains("Vendor Quote Lead Time") Or qCustomQ.BackendName.Contains("Vendor Quote LeadTime") Then
              instructionName = "Purchased Leadtime"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.NumericInteger Then
                ' A negative lead time is ignored, and a fractional one is rounded up.
                If qCustomQ.CurrentFloatValue >= 0 Then
                  oInstructionValue = Ceiling(CSng(qCustomQ.CurrentFloatValue))
                End If
              End If
            ElseIf qCustomQ.BackendName.Contains("Other Vendor") Then
              instructionName = "Vendor"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then
                oInstructionValue = qCustomQ.CurrentStringValue
              End If
            ElseIf qCustomQ.BackendName.Contains("Vendor") Then
              instructionName = "Vendor"
              If qCustomQ.QuestionType = WeltaRia.QuestionTypes.TextBox Then
                oInstructionValue = qCustomQ.CurrentStringValue
              ElseIf qCustomQ.QuestionType = WeltaRia.QuestionTypes.DropDownList Then
                ' A dropdown vendor extends the part ID the same way the lookup does; the answer
                ' "Other" leaves the ID unchanged.
                If Not qCustomQ.CurrentAnswer Is Nothing AndAlso qCustomQ.CurrentAnswerBackendName <> "Other" Then
                  strPartID = strPartID & "-" & qCustomQ.CurrentAnswerBackendName
                End If
              End If
            End If
            ' An instruction is added only when both its name and value are non-empty, so
            ' unanswered questions and the manufacturer add nothing.
            If Not instructionName = "" And Not oInstructionValue = "" Then oInstructionList.Add(New MultilevelBomInstruction(instructionName, oInstructionValue))
          End If
        Next
        ' The result looks like "Hinge, Maker, Quote # Q7", depending on which answers were given.
        oInstructionList.Add(New MultilevelBomInstruction("PurchaseDescription", strPurchaseDescription))
      End If
    Else
      '7/17/2009 check to see if item is in_progress hardware item (instructions only)
      '          if hardware defined by part number
      If strPartID.StartsWith("Hardware") Or strPartID.StartsWith("Screen") Or strPartID.StartsWith("DoorComponent") Then
        isSpecialOrderHardware = True
      End If
      '#1 determine Family of part if null or empty
      If strPartID <> "" And strFamilyID = "" And Not isSpecialOrderHardware Then
        dtFromItemMasters = BOM_GetProfileByPartNumber(LibraryObject, strPartID)
        If dtFromItemMasters.Rows.Count > 0 Then
          '#1 find the column for Profile
          Dim sqlrDR As DataRow = dtFromItemMasters.Rows(0)
          For intIndex As Integer = 0 To dtFromItemMasters.Columns.Count - 1
            Dim strData As String
            strData = ""
            Dim objTempFromDBValue As Object = sqlrDR(intIndex)
            If objTempFromDBValue IsNot Nothing AndAlso Not IsDBNull(objTempFromDBValue) Then
              strData = CStr(objTempFromDBValue)
            End If
            Select Case dtFromItemMasters.Columns(intIndex).ColumnName
              Case "Profile"
                If strData <> "" Then
                  ' Only the first word of Profile is used, so "ABC 123" gives family "ABC".
                  If strData.Contains(" ") Then
                    Dim intSpace As Integer = strData.IndexOf(" ")
                    strData = Left(strData, intSpace)
                  End If
                  strFamilyID = strData
                End If
            End Select
          Next
        End If
      End If
      'additional code to fill in missing information based on part lookup
      If strPartID <> "" And strPartID <> strFamilyID And Not isSpecialOrderHardware Then
        Dim dtItemMasterFields As DataTable = BOM_GetFieldsFromItemMasters(Me.LibraryObject, strPartID, New String() {"UOM"})
        If Not dtItemMasterFields Is Nothing Then
          For Each sqlrDR As DataRow In dtItemMasterFields.Rows
            If Not sqlrDR Is Nothing AndAlso Not sqlrDR("UOM") Is Nothing Then
              If BOM_Convert_UOM_To_UnitOfMeasure(sqlrDR("UOM")) = "LF" Then
                isUnitOfMeasureLinearFeet = True
              End If
              Exit For
            End If
          Next
          dtItemMasterFields.Dispose()
        End If
      End If
    End If
    'dispose of data table
    If Not dtFromItemMasters Is Nothing Then
      dtFromItemMasters.Dispose()
    End If
    '#1 ensure Part Type and Part Class exist in instructions
    If strPartClass = "" Then strPartClass = "-"
    oInstructionList.Add(New MultilevelBomInstruction("Part Class", strPartClass))
    If strPartType = "" Then strPartType = "-"
    oInstructionList.Add(New MultilevelBomInstruction("Part Type", strPartType))
    '#1 make sure a Color and/or Product Sequence instruction exists (even if they haven't been answered)
    '   color can come in through EDI prices
    If oInstructionList.Item("Color") Is Nothing Then
      If Not oInstructionList.Item("Weatherstrip Color") Is Nothing Then
        oInstructionList.Add(New MultilevelBomInstruction("Color", oInstructionList.Item("Weatherstrip Color").Value))
      Else
        If Not (strColor = "-" Or strColor = "") Then
          oInstructionList.Add(New MultilevelBomInstruction("Color", strColor))
        End If
      End If
    End If
    ' An existing Product Sequence or Profile instruction wins over the arguments.
    If Not (strProductSequence = "-" Or strProductSequence = "") AndAlso oInstructionList.Item("Product Sequence") Is Nothing Then
      oInstructionList.Add(New MultilevelBomInstruction("Product Sequence", strProductSequence))
    End If
    'reset the family id to Profile (which should always exist), if null or empty
    If Not (strFamilyID = "-" Or strFamilyID = "") AndAlso oInstructionList.Item("Profile") Is Nothing Then
      oInstructionList.Add(New MultilevelBomInstruction("Profile", strFamilyID))
    End If
    ' sPartValue becomes the Quantity only if the caller did not already supply one.
    If oInstructionList.Item("Quantity") Is Nothing Then
      oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(sPartValue)))
    End If
    '#1 special code to manage quantities and size for LF orders
    If isUnitOfMeasureLinearFeet AndAlso Not oInstructionList.Item("Quantity") Is Nothing AndAlso Not oInstructionList.Item("Cut Length") Is Nothing Then
      Dim sQuantity As Single = 0
      Dim sCutLength As Single = 0
      Single.TryParse(oInstructionList.Item("Quantity").Value, sQuantity)
      Single.TryParse(oInstructionList.Item("Cut Length").Value, sCutLength)
      If sQuantity > 0 And sCutLength > 0 Then
        sPartValue = (sCutLength / 12) * sQuantity
      End If
    End If
    '#3 assign part to BOM
    newPart = New MultilevelBomPart(strPartID, sPartValue)
    newPart.Description = strPartDescription
    ' Without an assembly, the part is built but not attached anywhere.
    If Not oAssembly Is Nothing Then oAssembly.Parts.Add(newPart)
    If isSpecialOrderHardware Or isQuestionListFromPartLookup Then
      newPart.SpecialOrder = True
    End If
    '#1 remove temp instructions from BOM part lookup
    If Not oInstructionList.Item("BOM_SpecialOrderHardwarePriceAddon") Is Nothing Then
      oInstructionList.Remove(oInstructionList.Item("BOM_SpecialOrderHardwarePriceAddon"))
    End If
    If Not oInstructionList.Item("BOM_SpecialOrderHardwareDescriptionAddon") Is Nothing Then
      oInstructionList.Remove(oInstructionList.Item("BOM_SpecialOrderHardwareDescriptionAddon"))
    End If
    '#1 add instructions
    For Each inst As MultilevelBomInstruction In oInstructionList
      '#1 assign instruction to part
      newPart.Instructions.Add(New MultilevelBomInstruction(inst.Name, inst.Value))
      '#1 assign Fractional Inches instructions
      If IsNumeric(inst.Value) Then
        Dim instname As String = inst.Name
        ' And binds tighter than Or, so this reads as (Location without ID) or Length or Width or
        ' Height. The companion value is rounded to the nearest 1/64 inch.
        If instname.Contains("Location") And Not instname.Contains("ID") Or instname.Contains("Length") Or instname.Contains("Width") Or instname.Contains("Height") Then
          If Not instname = "Hardware Location" Then
            newPart.Instructions.Add(New MultilevelBomInstruction(instname & " (Fractional Inches)", ConvertDecimalToFraction(CSng(inst.Value), 0.015625F, RoundDirection.Nearest) & """"))
          End If
        End If
      End If
    Next
    '#1 clear oInstructionList
    oInstructionList.Clear()
  End Sub

  ''' <summary>
  ''' Returns visible questions whose backend name starts with the prefix. A missing group or an
  ''' empty prefix yields an empty list.
  ''' </summary>
  Private Function CreateCustomQuestionList(ByVal strQuestionPrefix As String, ByVal oQG As QuestionGroup) As QuestionList
    Dim returnQList As New QuestionList
    If Not oQG Is Nothing AndAlso Not strQuestionPrefix = "" Then
      For Each q As Question In oQG.Questions
        If q.Visible = True AndAlso q.BackendName.StartsWith(strQuestionPrefix) Then
          returnQList.Add(q)
        End If
      Next
    End If
    Return returnQList
  End Function

  ''' <summary>
  ''' Each visible, answered question becomes an instruction named after its backend name.
  ''' </summary>
  Private Sub CreatePartInstructionsFromCustomQuestionList(ByRef oPart As MultilevelBomPart, ByVal oQList As QuestionList)
    If Not oPart Is Nothing Then
      For Each q As Question In oQList
        If Not q Is Nothing AndAlso q.Visible = True Then
          Dim strValue As String = ""
          Select Case q.QuestionType
            ' For these question types the instruction value is the selected answer's backend name,
            ' added only when a visible answer is selected.
            Case QuestionTypes.DropDownList, QuestionTypes.CheckBox
              If Not q.CurrentAnswer Is Nothing AndAlso q.CurrentAnswer.Visible = True Then
                strValue = q.CurrentAnswerBackendName
              End If
            Case QuestionTypes.NumericInteger
              ' The numeric value is converted to text, so an answer of 0 becomes "0" and is still
              ' added.
              strValue = q.CurrentFloatValue
            Case QuestionTypes.TextBox
              strValue = q.CurrentStringValue
          End Select
          ' Empty values, such as an unanswered text box or no visible selected answer, add no
          ' instruction.
          If Not strValue = "" Then
            oPart.Instructions.Add(New MultilevelBomInstruction(q.BackendName, strValue))
          End If
        End If
      Next
    End If
  End Sub


End Class
