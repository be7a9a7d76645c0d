Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.DataAccessInterface
Imports System.Reflection

Partial Public Class BillOfMaterials
  Inherits GeneratedScript_BillOfMaterials

#Region " C_LooseParts --> Routings "

  ''' <summary>
  ''' Add minimal info (as simple values) to the MilenixLoosePartsRoutingsInfo object.
  ''' </summary>
  Private Sub GetLoosePartsRoutingsInfo_ShipFromDoorSillsDepartment(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As TormeVex.MultilevelBom, ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)

    ' Properties Exposed
    Dim bShipFromDoorSills As Boolean = False                               ' Output: Validation

    ' Local
    Dim bIsVistaLuxeCollection As Boolean = False                           ' Output: Validation
    Dim oComponent As TormeVex.MultilevelBom                       ' Parent assembly of the component (or the component itself)
    Dim sParentAssemblyName As String = ""

    ' Requirements
    Dim oAWindow As WeltaRia.AWindow
    For Each oAWindow In oMainCommon.Windows
      ' Exact, case-sensitive match. One such window in the main order disables the Door/Sills
      ' routing for every loose part.
      If oAWindow.SeriesName = "VistaLuxe Collection" Then
        bIsVistaLuxeCollection = True
      End If
    Next

    oComponent = BOM_GetParentAssembly(Common, oAssembly)
    ' With no parent, the assembly's own name is tested, so oComponent is never Nothing below.
    If oComponent Is Nothing Then oComponent = oAssembly

    ' ===============================================================================================================================================================================
    ' Ship From the Door/Sills Department
    ' ===============================================================================================================================================================================
    Dim bHasKnownNestedAssembliesForShipFromDoorSills As Boolean = False
    Dim bHasKnownLoosePartsForShipFromDoorSills As Boolean = False

    ' - Special Case: Any "Sill xxx" components that aren't from a known VistaLuxe window find routed to the Door/Sills dept.
    If (Not bIsVistaLuxeCollection) Then
      ' Only parts not attached to a window here (Common.Windows.Count = 0) qualify, and a sill
      ' nested under "Exterior Casing/Accessories" stays with that assembly. All three tests are
      ' evaluated because `And` does not short-circuit.
      If oAssembly.Name.StartsWith("Sill ") And (Common.Windows.Count = 0) And (Not (oComponent.Name.Contains("Exterior Casing/Accessories"))) Then
        bShipFromDoorSills = True
      ElseIf (Not (oComponent Is Nothing)) AndAlso (oComponent.Name.StartsWith("Sill ")) And (Common.Windows.Count = 0) Then
        bShipFromDoorSills = True
      End If
    End If

    ' Always assigned, so a False here replaces any earlier value on oLPRInfo.
    oLPRInfo.ShipFromDoorSillsDepartment = bShipFromDoorSills

  End Sub

  Private Sub GetLoosePartsRoutingsInfo_ShipFromDoubleHungDepartment(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As TormeVex.MultilevelBom, ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)

    ' Properties Exposed
    Dim bShipFromDoubleHung As Boolean = False

    ' Requirements
    Dim oAWindow As WeltaRia.AWindow
    Dim sShortDescription As String

    ' ===============================================================================================================================================================================
    ' Ship from Double Hung department
    ' ===============================================================================================================================================================================

    ' Jamb extensions applied to a DH Bay (joined 2 or 3 DH windows) 
    If oAssembly.Name = "Extension Jamb" Then
      ' Scans the whole order (oMainCommon), not just this part's windows. One match is enough.
      For Each oAWindow In oMainCommon.Windows
        sShortDescription = oAWindow.ShortDescription
        ' Any description containing "Bay" counts, so "Casement Rectangle Bay" also sets this,
        ' and the same jamb is then flagged for both Double Hung and Casement.
        If sShortDescription.Contains("Bay") Then bShipFromDoubleHung = True
      Next
    End If

    oLPRInfo.ShipFromDoubleHungDepartment = bShipFromDoubleHung

  End Sub

  Private Sub GetLoosePartsRoutingsInfo_ShipFromCasementDepartment(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As TormeVex.MultilevelBom, ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)

    ' Properties Exposed
    Dim bShipFromCasement As Boolean = False

    ' Requirements
    Dim oAWindow As WeltaRia.AWindow
    Dim sShortDescription As String

    ' ===============================================================================================================================================================================
    ' Ship from Casement department
    ' ===============================================================================================================================================================================

    ' Jamb extensions applied to a Casement Rectangle Bay (two casement rectangles joined together)
    '   -OR-
    ' Jamb extensions applied to a Casement Rectangle Bow (three or more casement rectangles joined together)
    If oAssembly.Name = "Extension Jamb" Then
      For Each oAWindow In oMainCommon.Windows
        sShortDescription = oAWindow.ShortDescription
        ' Bays and bows both route here. Case-sensitive substring match.
        If sShortDescription.Contains("Casement Rectangle Bay") Or sShortDescription.Contains("Casement Rectangle Bow") Then bShipFromCasement = True
      Next
    End If

    oLPRInfo.ShipFromCasementDepartment = bShipFromCasement

  End Sub

#End Region

End Class
