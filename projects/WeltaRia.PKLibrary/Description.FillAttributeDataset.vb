' Caches attribute query results and formats lead-time breakdowns. FillAttributeDataset first
' looks for a table in the instance's PropertyBag hashtable, keyed by the SQL text. Only when none
' is found does it run the query through PKDataAccess and store the first result table in the bag.
' For lead times, the GetLeadTimeValue overloads record each option's short name in a nested
' dictionary keyed by lead-time type and lead-time value. AddLeadTimeExtraDataFields fills that
' dictionary through GetLeadTimeCommonWithOptions and writes it out as two extra data fields.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.POP.PQ.VIRTUAL30
Imports WeltaRia.PQ10
Imports WeltaRia.PopCostCalc

Partial Public Class Description
    Inherits NonCS_Description

#Region "Find Properties"
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        ' ok means the query still has to be run. It turns False only once a cached value has been
        ' assigned to oDT.
        Dim ok As Boolean = True
        'First Try to find in the Vinculum
        Dim Ds As Object = GetDataSet(strSQL)

        If Not IsNothing(Ds) Then
            Try
                ' With Option Strict Off this is a late-bound conversion. If the cached object is
                ' not a DataTable, the conversion throws, the exception is swallowed and ok stays
                ' True, so the query runs and its result replaces the bad cache entry.
                oDT = Ds
                ok = False
            Catch ex As Exception
                'Not such property
            End Try
        End If

        If ok Then
            Dim DataAccObj As New PKDataAccess(Me)
            Dim dataSet As DataSet = DataAccObj.ExecuteQuery(strSQL)
            If Not dataSet Is Nothing Then
                If dataSet.Tables.Count > 0 Then
                    ' Only the first table is used. If the query returns Nothing or no tables, oDT
                    ' keeps whatever the caller passed in.
                    oDT = dataSet.Tables(0)
                End If
            End If
            ' The bag is written even when no table was found. If oDT is Nothing, the stored value
            ' is Nothing, so the next lookup misses again and the query runs again.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If
    End Sub

    ''' <summary>
    ''' Returns the bag entry for the SQL text. The result is Nothing when the key is absent or the
    ''' bag itself is Nothing.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim PropertyArgs(1) As Object
        PropertyArgs(0) = PropertyBag
        PropertyArgs(1) = Model
        Return FindProperty(PropertyBag, Model)
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' Hashtable.Add throws on an existing key, so an existing entry is overwritten instead.
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' No return type is declared, so this returns Object. When the bag is Nothing, the function
    ''' falls through and returns Nothing.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object)
        If Not IsNothing(APropertyBag) Then
            Return APropertyBag.Item(FindKey)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Calculates the cumulative lead time for this configured product.
    ''' Called during registration and pricing.
    ''' Required method to be overwritten by each PK vertical.
    ''' </summary>
    ''' <param name="SourceCommon">VSACommon object whose signal committs have been processed already.</param>
    ''' <param name="BaseLeadTime">Base lead time</param>
    ''' <returns>Calculated cumulative lead time of the options in the product. Should not be inclusive of base lead time!</returns>
    ''' <remarks></remarks>
    Overrides Function GetLeadTimeCommon(ByVal SourceCommon As AVSACommon, _
                                ByVal BaseLeadTime As Integer) As Integer
        If Not SourceCommon.ShippingBranchName Is Nothing Then
            ' A "Not Shipped" branch contributes no lead time, and the option calculation is
            ' skipped entirely.
            If SourceCommon.ShippingBranchName = "Not Shipped" Then
                Return 0
            End If
        End If

        ' Passing Nothing for the dictionary means AddToLeadTimeList records no breakdown during a
        ' plain lead-time calculation.
        Return GetLeadTimeCommonWithOptions(SourceCommon, BaseLeadTime, CType(Nothing, Dictionary(Of CommonConstants.MilenixLeadTimeTypes, SortedDictionary(Of Integer, List(Of String)))))

    End Function

    Private Sub AddToLeadTimeList(ByVal Leadtime As Integer, _
                                ByVal ShortName As String, ByVal MilenixLeadTimeType As MilenixLeadTimeTypes, _
                            ByRef dLeadTimes As Generic.Dictionary(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String))))

        ' A Nothing dictionary is how callers opt out of recording.
        If dLeadTimes Is Nothing Then
            Exit Sub
        End If


        ' Inner collections are created on first use. For example, adding (5, "A") and then (5,
        ' "B") under OPTIONLEADTIME gives {OPTIONLEADTIME: {5: [A, B]}}. Adding the same name
        ' twice stores it twice.
        If Not dLeadTimes.ContainsKey(MilenixLeadTimeType) Then
            dLeadTimes.Add(MilenixLeadTimeType, _
                New Generic.SortedDictionary(Of Integer, Generic.List(Of String)))
        End If

        If Not dLeadTimes(MilenixLeadTimeType).ContainsKey(Leadtime) Then
            dLeadTimes(MilenixLeadTimeType).Add(Leadtime, _
                    New Generic.List(Of String))
        End If

        dLeadTimes(MilenixLeadTimeType)(Leadtime).Add(ShortName)
    End Sub

    Private Function GetLeadTimeValue(ByVal LookupName As String, _
                                ByVal ShortName As String, ByVal MilenixLeadTimeType As MilenixLeadTimeTypes, _
                            ByRef dLeadTimes As Generic.Dictionary(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String)))) As Integer

        ' The lead time is looked up by code name before being recorded.
        Dim leadTime As Integer = DataAccess.GetLeadTimeCodeValue(LookupName)

        AddToLeadTimeList(leadTime, ShortName, MilenixLeadTimeType, dLeadTimes)

        Return leadTime
    End Function

    ''' <summary>
    ''' This overload is for a lead time that is already known. It records and returns the value
    ''' unchanged.
    ''' </summary>
    Private Function GetLeadTimeValue(ByVal LeadTime As Integer, _
                                ByVal ShortName As String, ByVal MilenixLeadTimeType As MilenixLeadTimeTypes, _
                            ByRef dLeadTimes As Generic.Dictionary(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String)))) As Integer

        AddToLeadTimeList(LeadTime, ShortName, MilenixLeadTimeType, dLeadTimes)

        Return LeadTime
    End Function


    ''' <summary>
    ''' Adds the option and base lead time breakdowns of the main product as extra data fields.
    ''' </summary>
    ''' <param name="SourceCommon">VSACommon object whose signal committs have been processed already.</param>
    ''' <remarks></remarks>
    Sub AddLeadTimeExtraDataFields(ByVal SourceCommon As AVSACommon, _
                                       ByVal MainCommon As AVSACommon)

        Dim dLeadTimes As Generic.Dictionary(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String)))
        Dim sOptionLeadTimes As String = ""
        Dim sBaseLeadTimes As String = ""

        dLeadTimes = New Generic.Dictionary(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String)))

        ' The integer result is discarded. Only the breakdown collected in dLeadTimes is used
        ' here, and it is taken from MainCommon rather than SourceCommon.
        GetLeadTimeCommonWithOptions(MainCommon, DataAccess.GetBaseLeadTime, dLeadTimes)

        If Not dLeadTimes Is Nothing Then
            ' Each inner SortedDictionary enumerates lead times in ascending order. For example,
            ' {3: [A], 7: [B, C]} becomes "A = 3; B & C = 7".
            For Each dKvp As Generic.KeyValuePair(Of MilenixLeadTimeTypes, Generic.SortedDictionary(Of Integer, Generic.List(Of String))) In dLeadTimes
                If dKvp.Value.Count > 0 Then
                    Dim sNextLine As Integer = 0
                    Dim sLeadTimeLine As String = ""
                    For Each kvp As Generic.KeyValuePair(Of Integer, Generic.List(Of String)) In dKvp.Value
                        If kvp.Value.Count > 0 Then
                            sNextLine = kvp.Key
                            If sLeadTimeLine <> "" Then
                                sLeadTimeLine &= "; "
                            End If
                            Dim sOptionNameDelim As String = ""
                            For Each sOptionName As String In kvp.Value
                                If sOptionNameDelim <> "" Then
                                    sOptionNameDelim &= " & "
                                End If
                                sOptionNameDelim &= sOptionName
                            Next

                            sLeadTimeLine &= sOptionNameDelim & " = " & CStr(kvp.Key)
                        End If
                    Next

                    ' Lead-time types other than these two are built but dropped.
                    Select Case dKvp.Key
                        Case MilenixLeadTimeTypes.OPTIONLEADTIME
                            sOptionLeadTimes = sLeadTimeLine
                        Case MilenixLeadTimeTypes.BASETIME
                            sBaseLeadTimes = sLeadTimeLine
                    End Select
                End If
            Next
        End If

        ' Both fields are always written, as empty strings when no breakdown of that type was
        ' recorded.
        CSSharedFunctions.AddCommonExtraDataFields(SourceCommon, "OptionLeadTime", sOptionLeadTimes)
        CSSharedFunctions.AddCommonExtraDataFields(SourceCommon, "BaseLeadTime", sBaseLeadTimes)

    End Sub

End Class
