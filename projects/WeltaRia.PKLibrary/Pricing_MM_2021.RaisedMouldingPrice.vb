' Prices several add-ons for a window or door unit and caches SQL query results. Most pricing
' functions climb ParentWindow to the top-level unit, read back-end question answers, and then
' call LookupPricingAttr with the price book ID from GetPriceBookID. Each returns a Single that is
' 0 when its conditions are not met. FillAttributeDataset keeps query results in PropertyBag,
' keyed by the exact SQL text; it reads the cache through GetDataSet and FindProperty and writes
' to it through AddToPropertyBag.
Imports ZALDETIA.Data
Imports System.Data.SqlClient
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.Enums
Imports System.Linq

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "PK UDF Price Calculation"

    ''' <summary>
    ''' Adds up a per-foot moulding charge over the perimeter of every Wood Panel sub-unit, then
    ''' adds a one-off head casing amount and the insert moulding total. For a 24 by 36 panel the
    ''' perimeter is (24+36)*2/12 = 10 feet, and each per-foot price is multiplied by that figure
    ''' and rounded before it is added.
    ''' </summary>
    Private Function RaisedMouldingPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'Declaration of Raised Moulding
        Dim sgnSolidRaisedMoulding As Single = 0
        Dim sgnInsertRaisedMoulding As Single = 0
        ' Despite its name, this holds the value returned by the HC lookup, which is added
        ' directly to the price.
        Dim doubHeadCasingLengthFT As Single = 0


        'Initialization of Commonly used Price Book ID, Variant/Option names and other commonly used information.
        Dim intMMPBPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        'Declaration of common variables
        Dim strRaised As String = "Yes"
        ' Holds the panel perimeter as a Single. The division by 12 puts it in the same feet units
        ' as the per-foot prices.
        Dim intUnitSFT As Single = 0
        Dim oParentUnit, oUnit As Window
        Dim sglSelectedMouldingFeetPrice As Single
        Dim sglInsertMouldingFTPrice As Single


        ' Questions are read from the root unit, not from the window passed in, so every
        ' sub-window prices against the same answers.
        oParentUnit = oWindow
        Do While Not oParentUnit.ParentWindow Is Nothing
            oParentUnit = oParentUnit.ParentWindow
        Loop
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentUnit, "Unit", "Panel Style", True, "")
        Dim strSelectRaisedMoulding As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentUnit, "Unit", "Raised Moulding", True, "")
        Dim strSpeciesColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentUnit, "Species-Finish-Color", "Species", True, "")
        Dim strSelFinColChng As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentUnit, "Species-Finish-Color", "Change Species", True, "")
        Dim strIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oParentUnit)

        ' With no Wood Panel sub-units both totals stay 0, but the head casing amount below can
        ' still apply.
        For Each oUnit In CommonConstants.FindSubUnits(oWindow, "Wood Panel")
            With oUnit
                ' Neither lookup depends on the panel, so each iteration repeats them with the
                ' same arguments.
                sglSelectedMouldingFeetPrice = oWindow.LookupPricingAttr(strRaised, "3", "-", "-", intMMPBPriceBookID)
                sglInsertMouldingFTPrice = oWindow.LookupPricingAttr(strSpeciesColor, "197", "-", "-", intMMPBPriceBookID)
                intUnitSFT = (.Width + .Height) * 2 / 12
                ' Contains matches every Ogee profile answer, while the exact match below singles
                ' out the two-sided option.
                If strSelectRaisedMoulding.Contains("Ogee profile") Then
                    sgnSolidRaisedMoulding = sgnSolidRaisedMoulding + MathHelpers.Round(intUnitSFT * sglSelectedMouldingFeetPrice, 1, GeneralMath.RoundDirection.Nearest)
                End If
                ' Insert moulding depends only on the Change Species answer, not on the Ogee
                ' choice.
                If (strSelFinColChng = "Visible Interior") Or (strSelFinColChng = "Visible Interior and Exterior") Then
                    sgnInsertRaisedMoulding = sgnInsertRaisedMoulding + MathHelpers.Round(intUnitSFT * sglInsertMouldingFTPrice, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End With
        Next

        ' Doubling happens after the loop and before the head casing is added, so the head casing
        ' amount is never doubled.
        If strSelectRaisedMoulding = "Ogee profile (Exterior and Interior)" Then
            sgnSolidRaisedMoulding = sgnSolidRaisedMoulding * 2
            sgnInsertRaisedMoulding = sgnInsertRaisedMoulding * 2
        End If

        doubHeadCasingLengthFT = oWindow.LookupPricingAttr("HC", "12", "-", "-", intMMPBPriceBookID)

        ' Applies once per call, not per panel, and only for a radius head with one of the listed
        ' panel styles.
        If (strIsRadiusHead = True) And ((strPanelStyle = "Full Panel") Or (strPanelStyle = "1 Panel Over 1 Panel") Or (strPanelStyle = "6 Panels") Or (strPanelStyle = "8 Panels") Or (strPanelStyle = "1 Panel Over 2 Panels") Or (strPanelStyle = "2 Panels Over 2 Panels")) Then
            sgnSolidRaisedMoulding += doubHeadCasingLengthFT
        End If

        sgnSolidRaisedMoulding += sgnInsertRaisedMoulding

        Return sgnSolidRaisedMoulding
    End Function

    ''' <summary>
    ''' Returns a lock price only when the Door Hardware answer contains "Electronic", and 0
    ''' otherwise.
    ''' </summary>
    Private Function ElectronicMultiPointLockPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim sngmultipointLockPrice As Single = 0
        'Initialization of Commonly used Price Book ID, Variant/Option names and other commonly used information.
        Dim intMMPBPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim oUnit As Window

        oUnit = oWindow
        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop

        ' The root unit supplies only the series name, which keys the lookup.
        Dim strSeriesName As String = oUnit.SeriesName

        ' Unlike the series name, this answer is read from oWindow itself.
        Dim strMultiPointLock As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")

        If strMultiPointLock.Contains("Electronic") Then
            ' The full hardware answer is passed as a lookup key, so each electronic lock option
            ' can carry its own price.
            sngmultipointLockPrice = oWindow.LookupPricingAttr(strSeriesName, "5", strMultiPointLock, "-", intMMPBPriceBookID)
        End If

        Return sngmultipointLockPrice

    End Function

    ''' <summary>
    ''' Prices a fire-rated steel door sill from the sill style and colour chosen at the unit's
    ''' wrapping level. Any combination not listed falls through to 0.
    ''' </summary>
    Private Function SteelDoorSillPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim sngsteeldoorsill As Single = 0
        'Initialization of Commonly used Price Book ID, Variant/Option names and other commonly used information.
        Dim intMMPBPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim oUnit As Window
        oUnit = oWindow
        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop 'Navigate to the unit level

        Dim oUnitWrapping As AVSAWrapping
        ' The sill style and colour come from the root unit's wrapping, while the sash material is
        ' read from oWindow.
        oUnitWrapping = oUnit.ParentWrapping

        Dim strSillStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnitWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        Dim strDoorSillColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnitWrapping, "Casing-Jambs-Trim", "Door Sill Color", True, "")
        Dim blnIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oUnit)
        Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        Dim blnIsCompleteUnit As Boolean = CSSharedFunctions.CC_IsCompleteUnit(oUnit)
        Dim blnIsLooseFrame As Boolean = CSSharedFunctions.CC_IsLooseFrame(oUnit)

        ' The exterior-door test, the steel fire-rated sash and a complete unit or loose frame
        ' must all hold before any sill is priced.
        If blnIsExteriorDoor And (strSashMaterial = "Steel (Fire Rated)") And (blnIsCompleteUnit Or blnIsLooseFrame) Then
            ' The Adjustable and Bumper styles share one price, but only in Dark Bronze Anodized;
            ' any other colour leaves the price at 0.
            If (strSillStyle = "Adjustable (Fire Rated Unit)" Or strSillStyle = "Bumper (Fire Rated Unit)") And strDoorSillColor = "Dark Bronze Anodized" Then
                sngsteeldoorsill = oWindow.LookupPricingAttr("Steel Sill", "637", "-", "-", intMMPBPriceBookID)
            ElseIf strSillStyle = "ADA-compliant w/ Thermal Break (Fire Rated Unit)" And strDoorSillColor = "Clear Anodized" Then
                sngsteeldoorsill = oWindow.LookupPricingAttr("Steel Handicap Clear Sill", "637", "-", "-", intMMPBPriceBookID)
            ElseIf strSillStyle = "ADA-compliant w/ Thermal Break (Fire Rated Unit)" And strDoorSillColor = "Dark Bronze Anodized" Then ' Added as per ZALDETIA-1030
                sngsteeldoorsill = oWindow.LookupPricingAttr("Steel Handicap Bronze Sill", "637", "-", "-", intMMPBPriceBookID)
            End If
        End If

        Return sngsteeldoorsill

    End Function

    ''' <summary>
    ''' Jira-110 : special color combo price
    ''' </summary>
    Private Function SpecialColorComboPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'Declaration of Special Color Combo

        Dim sgnSpecialColorCombo As Single = 0
        ' The root unit is found by the loop below, but the Combination Color question is read
        ' from oWindow.
        Dim intMMPBPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oUnit As Window
        Dim strFrameColor As String
        Dim strInterior As String = "Yes"

        oUnit = oWindow

        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop
        strFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Combination Color", True, "")
        ' Colours in this list, or any answer containing "Custom", skip the base special-colour
        ' charge and leave it at 0.
        If Not (strFrameColor = "White" Or strFrameColor = "Coal Black" Or strFrameColor = "Rustic" Or strFrameColor = "Beige" Or _
            strFrameColor = "Sand" Or strFrameColor = "Hartford Green" Or strFrameColor = "Ultra Pure White" Or strFrameColor = "Chutney" Or _
            strFrameColor.Contains("Custom")) Then

            'Code added to fetch the Special Color Combo Price while changing the Sills to the Melamine Sill or Adding the Options Catalog Frames.

            sgnSpecialColorCombo = DataAccess.LookupPricingAttr("Combo - Special Color 2017", "0", strInterior, "", intMMPBPriceBookID)
        End If

        'Changes made as per ZALDETIA-1108 for special color combination(sgnSpecialColorCombo).

        Dim sglComboPrice As Single

        ' For these two series, the branch can replace whatever the base lookup produced.
        If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Ultra Series" Then

            ' When attribute 448 reports "True" for the frame colour, the price becomes 85% of
            ' ReturnComboPrice, rounded; for example, 200 becomes 170.
            If CommonConstants.PK_LookupAttribute(oWindow, "448", strFrameColor, "-", "-") = "True" Then
                sglComboPrice = 0
                sglComboPrice = CSSharedFunctions.CustomValue("ReturnComboPrice", oCommon, oWindow)
                sgnSpecialColorCombo = CSng(MathHelpers.Round(sglComboPrice * 0.85, 1.0, GeneralMath.RoundDirection.Nearest))
            End If
        End If
        Return sgnSpecialColorCombo
    End Function

    ''' <summary>
    ''' ZALDETIA-913
    ''' Special Color Combo Listing price component
    ''' </summary>
    ''' <param name="oCommon"></param>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    Private Function FSCListPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        ' Returns the add-on price of the FSC List Price answer, or 0 when there is none; both
        ' branches give the same result.
        Dim sgnFSCListPrice As Single
        Dim sglFSCListPrice As Single = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Species-Finish-Color", "FSC List Price", False)
        If sglFSCListPrice = 0 Then
        Else
            sgnFSCListPrice = sglFSCListPrice
        End If
        Return sgnFSCListPrice
    End Function

    ''' <summary>
    ''' Loads a query result into oDT, reusing a cached table when one exists for the same SQL text.
    ''' Otherwise it runs the query and caches the result.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        'we will determine if its present in the Array if yes copy this array and send back
        'if not we will create the query form the DB return the dataset
        '-----------------------------------------------------------------------
        'Copy the prices into list and save in an array
        Dim blnNew As Boolean = True
        ' The cache key is the raw SQL string, so queries that differ only in spacing or case are
        ' cached separately.
        Dim objPrice As Object = GetDataSet(strSQL)

        If Not IsNothing(objPrice) Then
            Try
                ' If the cached object is not a DataTable, the cast throws and is swallowed, and
                ' the query then runs against the database.
                oDT = CType(objPrice, DataTable)
                blnNew = False
            Catch ex As Exception

            End Try
        End If

        If blnNew Then
            Dim oDA As New PKDataAccess(Me)
            Dim oDS As DataSet = oDA.ExecuteQuery(strSQL)
            If Not oDS Is Nothing Then
                If (oDS.Tables.Count > 0) Then
                    ' Only the first table is kept; with no tables, oDT keeps whatever the caller
                    ' passed in.
                    oDT = oDS.Tables(0)
                End If
            End If
            ' The value stored may be Nothing; a later call then sees IsNothing and runs the query
            ' again, so failed queries are not cached.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If

    End Sub

    Private Function GetDataSet(ByVal Model As String) As Object

        GetDataSet = FindProperty(PropertyBag, Model)

    End Function

    ''' <summary>
    ''' Returns Nothing when the bag is Nothing or the key is absent, since Hashtable.Item gives
    ''' Nothing for a missing key.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        FindProperty = Nothing
        If Not IsNothing(APropertyBag) Then
            FindProperty = APropertyBag.Item(FindKey)
        End If
    End Function

    ''' <summary>
    ''' Overwrites an existing key rather than letting Add throw on a duplicate. Unlike
    ''' FindProperty, the bag must not be Nothing.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

#End Region

End Class
