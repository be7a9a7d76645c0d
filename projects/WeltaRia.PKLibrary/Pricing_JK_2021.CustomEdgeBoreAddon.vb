' Prices custom add-on options for a window and caches query results. Each Custom...Addon function
' looks up one or more named price lists for the given window through CSSharedFunctions and
' returns their total as a Single. The window-level ones pair a list price with a matching
' shipping/setup price in one product category, while the grille ones read a single list.
' FillAttributeDataset, GetDataSet, AddToPropertyBag and FindProperty share the PropertyBag
' Hashtable as a cache of DataTables keyed by SQL text. A query hits the database only when no
' usable cached table is found, and its result is then stored for later calls.
Imports WeltaRia

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Looks up the list price and the shipping/setup price for the same option in the same
    ''' category and adds them, e.g. 12.5 and 40 give 52.5.
    ''' </summary>
    Private Function CustomEdgeBoreAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Edge Bore List Add-on"
        Const SHIPMENT_LIST As String = "Custom Edge Bore Shipping/Setup List Add-on"
        ' Both lookups match on the exact list name text, so each constant must match the stored
        ' list name character for character.
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)

        ' When both prices are 0 the default 0 of functionReturnValue is returned, so the result
        ' equals the sum in every case.
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same two-lookup pattern as the edge bore add-on, using the mortise list names.
    ''' </summary>
    Private Function CustomMortiseAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Mortise List Add-on"
        Const SHIPMENT_LIST As String = "Custom Mortise Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same pattern for hardware color; a window with neither list priced returns 0.
    ''' </summary>
    Private Function CustomHardwareColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Hardware Color List Add-on"
        Const SHIPMENT_LIST As String = "Custom Hardware Color Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same pattern for sash lift handle color.
    ''' </summary>
    Private Function CustomSashLiftHandleColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Sash Lift Handle Color List Add-on"
        ' This shipping list name is shorter than its siblings ("Ship/Setup ... Add"); since
        ' matching is by exact text, aligning it with the others would stop it from matching the
        ' stored name.
        Const SHIPMENT_LIST As String = "Custom Sash Lift Handle Color Ship/Setup List Add"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same two-lookup pattern for the strike add-on.
    ''' </summary>
    Private Function CustomStrikeAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Strike List Add-on"
        Const SHIPMENT_LIST As String = "Custom Strike Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same two-lookup pattern for hinges.
    ''' </summary>
    Private Function CustomHingesAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Hinges List Add-on"
        Const SHIPMENT_LIST As String = "Custom Hinges Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same pattern for hinge color, which is priced separately from the hinges add-on.
    ''' </summary>
    Private Function CustomHingeColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Hinge Color List Add-on"
        Const SHIPMENT_LIST As String = "Custom Hinge Color Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Same pattern for screen mesh, still under the Hardware-Accessories category.
    ''' </summary>
    Private Function CustomScreenMeshAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single

        Const PRODUCT_CATEGORY As String = "Hardware-Accessories"
        Const LIST As String = "Custom Screen Mesh List Add-on"
        Const SHIPMENT_LIST As String = "Custom Screen Mesh Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        If AddonPrice = 0 And Shipping = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice + Shipping
        End If
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Reads one grille list with no category argument and no shipping/setup part, so the result is
    ''' just that list price, or 0.
    ''' </summary>
    Private Function CustomBarSizeAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Const BS_LIST As String = "Custom Bar Size List Add-on"
        AddonPrice = CSSharedFunctions.ReturnGrilleAppAddonPrice(oWindow, BS_LIST, False)
        If AddonPrice = 0 Then
            'Continue processing
        Else
            functionReturnValue = AddonPrice
        End If
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Same single-list grille lookup as the bar size add-on, for the interior bar profile list.
    ''' </summary>
    Private Function CustomBarProfileInteriorAddonPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim CustomBarProfileInteriorAddon As Single
        Const LIST As String = "Custom Bar Profile - Interior List Add-On"
        CustomBarProfileInteriorAddon = CSSharedFunctions.ReturnGrilleAppAddonPrice(oWindow, LIST, False)
        If CustomBarProfileInteriorAddon = 0 Then
            'Continue processing
        Else
            functionReturnValue = CustomBarProfileInteriorAddon
        End If
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Reads the same two list names under two categories, plain and vinyl extrusion parts, and
    ''' sums all four prices.
    ''' </summary>
    Private Function CustomColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim functionReturnValue As Single
        Dim AddonPrice As Single
        Dim Shipping As Single
        Dim VCustomColorAddon As Single
        Dim VShipping As Single
        Const PRODUCT_CATEGORY As String = "Extrusion Component Parts"
        Const LIST As String = "Custom Color List Add-on"
        Const SHIPMENT_LIST As String = "Custom Color Shipping/Setup List Add-on"
        AddonPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, LIST, False)
        Shipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, PRODUCT_CATEGORY, SHIPMENT_LIST, False)
        Const V_PRODUCT_CATEGORY As String = "Vinyl Extrusion Component Parts"
        ' The vinyl category reuses LIST and SHIPMENT_LIST, so both categories must name their
        ' lists identically.
        VCustomColorAddon = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, V_PRODUCT_CATEGORY, LIST, False)
        VShipping = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, V_PRODUCT_CATEGORY, SHIPMENT_LIST, False)

        ' The result equals the four-way sum in every case, e.g. 10 + 0 + 0 + 25 gives 35 and all
        ' zeros give 0.
        If AddonPrice = 0 And Shipping = 0 And VCustomColorAddon = 0 And VShipping = 0 Then
            'Continue processing

        Else
            functionReturnValue = AddonPrice + Shipping + VCustomColorAddon + VShipping
        End If
        Return functionReturnValue


    End Function

    ''' <summary>
    ''' Fills oDT with the table for strSQL, from the PropertyBag cache if possible, otherwise by
    ''' running the query. oDT is ByRef, so if neither source yields a table the caller's own value
    ''' is kept.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bNeedDatasetFromDatabase As Boolean = True
        ' The SQL text itself is the cache key, so queries differing only in spacing or case are
        ' cached separately.
        Dim obj As Object = GetDataSet(strSQL)

        If Not IsNothing(obj) Then
            Try
                ' This conversion throws if the cached object is not a DataTable; the Catch then
                ' leaves the flag set so the table is reloaded from the database.
                oDT = obj
                bNeedDatasetFromDatabase = False
            Catch ex As Exception
                'We will attempt to load it from the db
            End Try
        End If

        If bNeedDatasetFromDatabase Then
            Dim oPKDA As PKDataAccess = New PKDataAccess(Me)
            ' PKDataAccess is built with this instance; only the first table of the returned
            ' DataSet is used.
            Dim ds As DataSet = oPKDA.ExecuteQuery(strSQL)

            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    oDT = ds.Tables(0)
                End If
            End If
            ' Stores whatever oDT now holds, even the caller's original value when the query
            ' returned no tables. PropertyBag must not be Nothing here, because AddToPropertyBag
            ' calls Contains on it directly.
            AddToPropertyBag(PropertyBag, strSQL, oDT)

        End If

    End Sub
    ''' <summary>
    ''' Returns the cached object for a key, or Nothing when the key is absent or PropertyBag is
    ''' Nothing.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        GetDataSet = FindProperty(PropertyBag, Model)
    End Function
    ''' <summary>
    ''' Hashtable.Add throws on an existing key, so an existing entry is overwritten through the
    ''' indexer instead. A second store under the same key replaces the first.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Unlike AddToPropertyBag, tolerates a Nothing bag and returns Nothing.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim ToBeFound As Object = Nothing
        If Not IsNothing(APropertyBag) Then
            ' Reading a missing key through the Hashtable indexer returns Nothing instead of
            ' throwing.
            ToBeFound = APropertyBag.Item(FindKey)
        End If
        Return ToBeFound
    End Function
End Class
