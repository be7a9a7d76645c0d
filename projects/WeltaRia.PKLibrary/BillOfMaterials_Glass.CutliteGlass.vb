' Reads lite counts from a sub unit's glass questions and, when no lites other than A are counted,
' passes the sub unit to a library routine; it also builds a parametric shape from glass segments
' and collects the glass sub units of a window. It matches a glass sub unit to a bill-of-materials
' glass assembly by label, location or ordinal position. It caches query results in a hashtable
' property bag keyed by the SQL text. FillAttributeDataset reads the bag through GetDataSet and
' FindProperty before querying, and writes back through AddToPropertyBag.
Imports System.Collections
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Glass
  Inherits VSAPKLibrary

  Public Shared Sub CutliteGlass(ByVal oSubUnit As AWindow)
    ' Every count starts at zero and only changes when its question exists and holds a
    ' non-negative value, so absent or negative answers count as no lites.
    Dim intNoOfALites As Single = 0
    Dim intNoOfBLites As Single = 0
    Dim intNoOfCLites As Single = 0
    Dim intNoOfPolygonLites As Single
    Dim intNoOfRadiusLites As Single
    Dim intNoOfDLites As Single = 0
    Dim intNoOfELites As Single = 0
    Dim intNoOfFLites As Single = 0

    intNoOfPolygonLites = 0
    intNoOfRadiusLites = 0

    ' Only the questions on the first glass item are read; if that item is Nothing, every count
    ' stays zero.
    If oSubUnit.glass.Item(0) IsNot Nothing Then
      Dim oQstnA As Question = oSubUnit.glass.Item(0).Questions.Item("Number of A Lites")
      Dim oQstnB As Question = oSubUnit.glass.Item(0).Questions.Item("Number of B Lites")
      Dim oQstnC As Question = oSubUnit.glass.Item(0).Questions.Item("Number of C Lites")
      Dim oqstnPoly As Question
      Dim oQstnRadius As Question
      Dim oQstnD As Question = oSubUnit.glass.Item(0).Questions.Item("Number of D Lites")
      Dim oQstnE As Question = oSubUnit.glass.Item(0).Questions.Item("Number of E Lites")
      Dim oQstnF As Question = oSubUnit.glass.Item(0).Questions.Item("Number of F Lites")
      oqstnPoly = oSubUnit.glass.Item(0).Questions.Item("Number of Diamond Polygon Lites")
      oQstnRadius = oSubUnit.glass.Item(0).Questions.Item("Number of Diamond Radius Lites")

      If oQstnA IsNot Nothing Then
        ' A negative answer is ignored, leaving the count at zero.
        If oQstnA.CurrentFloatValue >= 0 Then
          intNoOfALites = oQstnA.CurrentFloatValue
        End If
      End If

      If oQstnB IsNot Nothing Then
        If oQstnB.CurrentFloatValue >= 0 Then
          intNoOfBLites = oQstnB.CurrentFloatValue
        End If
      End If

      If oQstnC IsNot Nothing Then
        If oQstnC.CurrentFloatValue >= 0 Then
          intNoOfCLites = oQstnC.CurrentFloatValue
        End If
      End If

      If oQstnD IsNot Nothing Then
        If oQstnD.CurrentFloatValue >= 0 Then
          intNoOfDLites = oQstnD.CurrentFloatValue
        End If
      End If

      If oQstnE IsNot Nothing Then
        If oQstnE.CurrentFloatValue >= 0 Then
          intNoOfELites = oQstnE.CurrentFloatValue
        End If
      End If

      If oQstnF IsNot Nothing Then
        If oQstnF.CurrentFloatValue >= 0 Then
          intNoOfFLites = oQstnF.CurrentFloatValue
        End If
      End If

      If oqstnPoly IsNot Nothing Then
        If oqstnPoly.CurrentFloatValue >= 0 Then
          intNoOfPolygonLites = oqstnPoly.CurrentFloatValue
        End If
      End If

      If oQstnRadius IsNot Nothing Then
        If oQstnRadius.CurrentFloatValue >= 0 Then
          intNoOfRadiusLites = oQstnRadius.CurrentFloatValue
        End If
      End If
    End If
    'IR-255920
    If (intNoOfBLites > 0 Or intNoOfCLites > 0 Or intNoOfDLites > 0 Or intNoOfELites > 0 Or intNoOfFLites > 0 Or intNoOfPolygonLites > 0 Or intNoOfRadiusLites > 0) Then
      ' Any positive count of B to F, polygon or radius lites ends the routine without further
      ' work; the A count never affects this decision.
      Exit Sub
    Else
      ' With only A lites (or none), the sub unit is passed as a one-element argument array to
      ' library function 1008, and the result is cast to GlassList.
      Dim obj(0) As Object
      obj(0) = oSubUnit
      Dim oGlassList As GlassList = CType(oSubUnit.LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "TDLLitesFromCNC", obj), GlassList)
      Exit Sub
    End If
  End Sub

  ''' <summary>
  ''' Generates new ADP from Glass Segment Information
  ''' </summary>
  ''' <param name="SourceGlass"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GenerateADPFromGlass(ByVal SourceGlass As Glass) As AAdvacnedDrawingParametric
    ' Builds the shape by converting each Line and Radius segment to a matching component, in
    ' segment order; segments of any other type are skipped.
    Dim newShape As New GeneralShapeParametric

    '  Loop through the glass segments creating related components
    For Each oSegment As ISegment In SourceGlass.GlassSegments
      Select Case oSegment.SegmentType
        Case SegmentTypes.Line
          newShape.Components.Add(New LineComponent(CType(oSegment, LineSegment)))
        Case SegmentTypes.Radius
          newShape.Components.Add(New RadiusComponent(CType(oSegment, RadiusSegment), True))
      End Select
    Next

    'Sort rip components clockwise starting from the left slot
    newShape.SortComponentsClockwise()
    ' Simplify the components i.e. remove joints
    newShape.SimplifyComponents()

    ' Make sure X,Y parameters are assigned to components
    DrawingHelpers.AssignGenericComponentLocations(newShape.Components.ToArray)

    ' Recalculate shape properities from components
    newShape.RecalcuatePropertiesFromComponents()

    ' Closing the outline changes the shape, so the clockwise sort and property recalculation are
    ' repeated so that ordering and properties match the closed shape.
    If Not newShape.IsClosedShape Then
      CSSharedFunctions.CloseShape(newShape)
      newShape.SortComponentsClockwise()
      newShape.RecalcuatePropertiesFromComponents()
    End If

    Return newShape

  End Function

  ''' <summary>
  ''' Returns the glass sub units of a window; the search method depends on whether the product type
  ''' names a stile-and-rail or multi-sliding door.
  ''' </summary>
  Public Shared Function GetGlassSubAssemblies(oWindow As AWindow) As WindowList

    Dim oGlassSubAssemblies As New WindowList

    ' Choose the Sub Units under the AWindow

    If ((oWindow.ProductType).ToString.Contains("StileAndRailDoor") = False) And ((oWindow.ProductType).ToString.Contains("MultiSlidingDoor") = False) Then
      'chooing the Sub Units that contains Glass
      For Each oSubUnit As Window In oWindow.SubUnits
        ' For other products, only direct sub units are checked, and the match is on a
        ' case-sensitive "Glass" substring in the name rather than on the sub unit type.
        If oSubUnit.SubUnitName.Contains("Glass") Then
          oGlassSubAssemblies.Add(oSubUnit)
        End If
      Next

    ElseIf (oWindow.ProductType).ToString.Contains("StileAndRailDoor") = True Or (oWindow.ProductType).ToString.Contains("MultiSlidingDoor") Then
      ' For door products, the tree is walked five levels deep by SubUnitType; glass units deeper
      ' than that are not collected, and a glass unit and its glass descendants are all added.
      For Each osubunit As Window In oWindow.SubUnits
        If osubunit.SubUnitType = SubUnitTypes.GlassSubUnit Then
          oGlassSubAssemblies.Add(osubunit)
        End If
        For Each osubunit1 As Window In osubunit.SubUnits
          If osubunit1.SubUnitType = SubUnitTypes.GlassSubUnit Then
            oGlassSubAssemblies.Add(osubunit1)
          End If
          For Each osubunit2 As Window In osubunit1.SubUnits
            If osubunit2.SubUnitType = SubUnitTypes.GlassSubUnit Then
              oGlassSubAssemblies.Add(osubunit2)
            End If
            For Each osubunit3 As Window In osubunit2.SubUnits
              If osubunit3.SubUnitType = SubUnitTypes.GlassSubUnit Then
                oGlassSubAssemblies.Add(osubunit3)
              End If
              For Each osubunit4 As Window In osubunit3.SubUnits
                If osubunit4.SubUnitType = SubUnitTypes.GlassSubUnit Then
                  oGlassSubAssemblies.Add(osubunit4)
                End If
              Next
            Next
          Next
        Next
      Next
    End If
    Return oGlassSubAssemblies
  End Function

  Public Shared Function IsGlassSubUnitSameAsAssembly(ByVal oWindow As AWindow, ByVal oGlassSubAssembly As AWindow, ByVal oGlassBOMAssembly As MultilevelBom, ByVal iGlassCounter As Integer) As Boolean

    Dim bIsTrue As Boolean = False

    ' A sub unit without glass can never match an assembly.
    If CInt(oGlassSubAssembly.glass.Count) = 0 Then
      Return False
    End If

    ' We need to determine if this is from a transom sash...Let's find the top assembly
    Dim topWindow As Window = CType(oGlassSubAssembly, Window)

    ' Climbs ParentWindow links to the root window, whose product type and shape decide which
    ' matching rule applies.
    While Not topWindow.ParentWindow Is Nothing
      topWindow = CType(topWindow.ParentWindow, Window)
    End While

    Dim bIsOtherShape As Boolean = CSSharedFunctions.CC_IsOtherShape(topWindow)

    Dim bIsSwingTransom As Boolean = False
    If (topWindow.ProductType).ToString.Contains("StileAndRailDoor") Then
      If CSSharedFunctions.CC_IsSwingingDoorTransom(topWindow) Then
        bIsSwingTransom = True
      End If
    End If

    Dim strGlassLocationForAssembly As String = ""
    If oGlassBOMAssembly.Instructions.Item("Glass Location") IsNot Nothing Then
      strGlassLocationForAssembly = oGlassBOMAssembly.Instructions.Item("Glass Location").Value.ToString
    End If
    Dim strGlassLabelForAssembly As String = ""
    If oGlassBOMAssembly.Instructions.Item("Glass Label") IsNot Nothing Then
      strGlassLabelForAssembly = oGlassBOMAssembly.Instructions.Item("Glass Label").Value.ToString
    End If
    ' And binds tighter than Or here: the label/location rule applies to non-door products or
    ' swing-door transoms, in both cases only when the root is not an other-shape unit.
    If ((topWindow.ProductType).ToString.Contains("StileAndRailDoor") = False And (topWindow.ProductType).ToString.Contains("MultiSlidingDoor") = False Or bIsSwingTransom = True) And bIsOtherShape = False Then

      ' Matches when the assembly's label equals the sub unit name or its location equals "Glass "
      ' plus the counter, for example counter 2 against "Glass 2".
      If (oGlassSubAssembly.SubUnitName = strGlassLabelForAssembly) Or (strGlassLocationForAssembly = "Glass " & iGlassCounter) Then
        bIsTrue = True
      Else
        If strGlassLabelForAssembly.Contains("Glass ") Then

          ' Finds the 1-based position of the sub unit among the root's direct sub units; if it is
          ' not there, the counter ends at the total count.
          Dim iSubUnitCounter As Integer = 0
          For Each oSub As AWindow In topWindow.SubUnits
            iSubUnitCounter += 1
            If oSub Is oGlassSubAssembly Then
              Exit For
            End If
          Next
          ' For example, the third direct sub unit matches a label such as "Glass 3" because it
          ' ends with " 3".
          If strGlassLabelForAssembly.EndsWith(" " & iSubUnitCounter) Then
            bIsTrue = True
          End If

        End If

      End If

    Else

      ' Numbers every BOM node named "Glass" in traversal order across three levels, recording the
      ' 1-based ordinal at which the given assembly appears.
      Dim iGlassAssemblyCount As Integer = 0
      Dim iGlassCounterDuplicate As Integer = 0

      For Each oBOMAssembly As MultilevelBom In oWindow.MultiLevelBOM

        If oBOMAssembly.Name = "Glass" Then
          iGlassAssemblyCount = iGlassAssemblyCount + 1
          If oBOMAssembly Is oGlassBOMAssembly Then
            iGlassCounterDuplicate = iGlassAssemblyCount
          End If
        End If

        For Each oBOMSubAssembly1 As MultilevelBom In oBOMAssembly

          If oBOMSubAssembly1.Name = "Glass" Then
            iGlassAssemblyCount = iGlassAssemblyCount + 1
            If oBOMSubAssembly1 Is oGlassBOMAssembly Then
              iGlassCounterDuplicate = iGlassAssemblyCount
            End If
          End If

          For Each oBOMSubAssembly2 As MultilevelBom In oBOMSubAssembly1

            If oBOMSubAssembly2.Name = "Glass" Then
              iGlassAssemblyCount = iGlassAssemblyCount + 1
              If oBOMSubAssembly2 Is oGlassBOMAssembly Then
                iGlassCounterDuplicate = iGlassAssemblyCount
              End If
            End If
          Next
        Next

      Next

      ' For example, if the given assembly is the third "Glass" node found and the counter is 3,
      ' it matches; if it was never found, its ordinal stays 0.
      If iGlassCounter = iGlassCounterDuplicate Then
        Return True
      End If
    End If
    Return bIsTrue
  End Function

  ''' <summary>
  ''' Loads a DataTable for the query, using the property bag copy keyed by the SQL text when one
  ''' exists, otherwise querying and caching the result.
  ''' </summary>
  Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
    ' if data is not already stored in the bag we need to fill it
    Dim retVal As Boolean = True
    Dim oDS As DataSet
    Dim oObj As Object = GetDataSet(strSQL)

    If Not IsNothing(oObj) Then
      Try
        ' A cached value that cannot be cast leaves retVal True, so the table is queried again and
        ' the cached entry is replaced.
        oDT = CType(oObj, DataTable)
        retVal = False
      Catch ex As Exception
        'not the correct object...return must re-fill dataset
      End Try
    End If

    ' if data is not already stored in the bag we need to fill it
    If retVal Then
      ' If the query returns no data set or no tables, oDT keeps the value it came in with, and
      ' that value is what gets cached under the SQL key.
      Dim DA As New PKDataAccess(Me)
      oDS = DA.ExecuteQuery(strSQL)
      If (oDS IsNot Nothing) Then
        If oDS.Tables.Count > 0 Then
          oDT = oDS.Tables(0)
        End If
      End If

      ' Add table to property bag
      AddToPropertyBag(PropertyBag, strSQL, oDT)
    End If
  End Sub

  ''' <summary>
  ''' Returns the object cached under the given key, or Nothing when neither the bag nor the key
  ''' exists.
  ''' </summary>
  Private Function GetDataSet(ByVal Model As String) As Object
    'Try to retrieve object from PropertyBag
    Dim objProperty As Object = Nothing
    Dim Params(1) As Object
    Dim strCellName As String = "FindProperty"
    Params(0) = PropertyBag
    Params(1) = Model
    objProperty = FindProperty(PropertyBag, Model)

    Return objProperty
  End Function

  Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
    ' Hashtable.Add throws on a duplicate key, so an existing entry is overwritten in place.
    If APropertyBag.Contains(Key) Then
      APropertyBag(Key) = Value
    Else
      APropertyBag.Add(Key, Value)
    End If
  End Sub

  Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
    Dim objReturn As Object = Nothing

    ' A missing bag yields Nothing; the Hashtable indexer also yields Nothing for an absent key.
    If Not IsNothing(APropertyBag) Then
      objReturn = APropertyBag(FindKey)
    End If

    Return objReturn
  End Function

End Class
