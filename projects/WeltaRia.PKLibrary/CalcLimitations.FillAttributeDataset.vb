' Fetches query results into a DataTable through a Hashtable property bag on the library, which
' caches tables by their SQL text so a repeated query reuses the stored table instead of running
' again. The shared helpers FindProperty and AddToPropertyBag do the lookup and upsert for that
' cache. A nested comparer orders test report size ranges by width, then by height. An obsolete
' routine walks the windows of a common object and checks each rated window's box size and sash
' glass height against its test report size combinations. It adds hard window limitations when
' every combination is exceeded or a glass pane is too tall.
Option Explicit On

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations


    ''' <summary>
    ''' The result comes back through ByRef oDT. The SQL text itself is the cache key, so two calls
    ''' share an entry only when their strings match exactly.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable, ByVal oLibrary As VSALibrary)
        ' InFlag stays True unless a cached DataTable was found and cast, and it decides whether
        ' the query must run.
        Dim InFlag As Boolean = True
        Dim oObject As Object = GetDataSet(strSQL, oLibrary)
        If Not IsNothing(oObject) Then
            ' A cached value that is not a DataTable makes CType throw. The exception is swallowed
            ' and the query runs as if nothing were cached.
            Try
                oDT = CType(oObject, DataTable)
                InFlag = False
            Catch ex As Exception

            End Try
        End If
        If InFlag Then
            Dim oPKDataAccess As New PKDataAccess(oLibrary)
            ' Only the first table of the returned DataSet is used. A Nothing or empty DataSet
            ' leaves oDT holding whatever the caller passed in, and that value is what gets
            ' cached.
            Dim oDataset As DataSet = oPKDataAccess.ExecuteQuery(strSQL)
            If Not oDataset Is Nothing Then
                If oDataset.Tables.Count > 0 Then
                    oDT = oDataset.Tables(0)
                End If
            End If
            ' Caching oDT under strSQL lets the next call with the same text take the early path.
            ' A cached Nothing fails the IsNothing test, so that query runs again.
            AddToPropertyBag(oLibrary.PropertyBag, strSQL, oDT)
        End If
    End Sub

    ''' <summary>
    ''' Returns the bag entry keyed by Model, or Nothing when the key is absent or the bag is
    ''' Nothing. The caller decides whether the entry is a DataTable.
    ''' </summary>
    Private Shared Function GetDataSet(ByVal Model As String, ByVal oLibrary As AVSALibrary) As Object
        Dim Parameters(1) As Object

        Parameters(0) = oLibrary.PropertyBag
        Parameters(1) = Model
        GetDataSet = FindProperty(oLibrary.PropertyBag, Model)
    End Function


    ''' <summary>
    ''' Replaces the value for an existing key and adds it otherwise. The Contains check keeps
    ''' Hashtable.Add from throwing on a duplicate key. The bag must not be Nothing, since nothing
    ''' here guards against that.
    ''' </summary>
    Public Shared Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Tolerates a Nothing bag by returning Nothing. The Hashtable indexer also yields Nothing for
    ''' an absent key, so callers cannot tell a missing key from a stored Nothing.
    ''' </summary>
    Public Shared Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        FindProperty = Nothing

        If Not IsNothing(APropertyBag) Then
            FindProperty = APropertyBag.Item(FindKey)
        End If
    End Function

    ''' <summary>
    ''' SortOrder only changes the direction of the width comparison. Any value other than None or
    ''' Ascending behaves as descending.
    ''' </summary>
    Public Class TestReportSort
        Implements IComparer(Of CSSharedFunctions.SizeRange)

        Public Property SortOrder As RatingSortOrder


        ''' <summary>
        ''' The parameterless constructor defaults to Descending, so wider sizes come first.
        ''' </summary>
        Public Sub New()
            Me.New(RatingSortOrder.Descending)
        End Sub

        Public Sub New(SortOrder As RatingSortOrder)
            Me.SortOrder = SortOrder
        End Sub

        ''' <summary>
        ''' Compares the widths/heights of 2 sizes -
        ''' Sorts first on width, then on height
        ''' For descending rating tables, greater numbers come first then smaller values
        ''' For ascending fixed rating tables, smaller numbers come first, then larger
        ''' </summary>
        Public Function Compare(x As CSSharedFunctions.SizeRange, y As CSSharedFunctions.SizeRange) As Integer Implements System.Collections.Generic.IComparer(Of CSSharedFunctions.SizeRange).Compare
            ' Nothing ranks before any size, and two Nothing values are equal.
            If x Is Nothing AndAlso y Is Nothing Then
                Return 0
            End If
            If x Is Nothing Then
                Return -1
            End If
            If y Is Nothing Then
                Return 1
            End If
            ' Height ties are broken ascending whatever the SortOrder: 36 x 48 sorts before 36 x
            ' 60 even in Descending. With Descending, comparing 40 x 50 against 36 x 60 returns
            ' -1, so the 40-wide size comes first.
            Dim widthX = x.width
            Dim widthY = y.width
            ' Equal widths are ordered by height alone.
            If widthX = widthY Then
                'Sort next on height
                If x.Height > y.Height Then
                    Return 1
                End If
                If y.Height > x.Height Then
                    Return -1
                End If
                Return 0
            End If
            ' Descending puts the wider size first. None and Ascending put it last.
            If widthX > widthY Then
                ' With Ascending, comparing 40 x 50 against 36 x 60 returns 1, which places the
                ' narrower 36 size first.
                If SortOrder = RatingSortOrder.None OrElse SortOrder = RatingSortOrder.Ascending Then
                    Return 1
                End If
                Return -1
            End If
            'Width Y greater than width X
            If SortOrder = RatingSortOrder.None OrElse SortOrder = RatingSortOrder.Ascending Then
                Return -1
            End If
            Return 1
        End Function


    End Class

    <Obsolete("Moved to 200")>
    Private Sub GetMaxTestReportLimitations(ByVal common As AVSACommon)

        ' The exceeded flags are reset for each size combination. After the loop they are reloaded
        ' from largestTestedSizeRange.
        Dim WidthExceeded As Boolean = False
        Dim HeightExceeded As Boolean = False
        Dim bGlassHEx As Boolean = False
        ' Declared outside the window loop, so the box-size message is added at most once for the
        ' whole call, even when several windows exceed. The glass message has no such guard.
        Dim bMulledMsg As Boolean = False
        Dim iDXPos As Integer = 0

        Dim iWinPos As Integer
        For iWinPos = 0 To common.Windows.Count - 1

            Dim sFloatGrade As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(iWinPos), "Performance", "Performance", True, "")
            ' Only graded windows are checked. An empty value, anything containing Not Rated or
            ' Not DP Rated, and the Standard, Non-Impact and Commercial grades all skip the
            ' window.
            If Not (sFloatGrade.Contains("Not Rated") Or sFloatGrade.Contains("Not DP Rated") Or sFloatGrade = "") And Not sFloatGrade = "Standard Performance" And Not sFloatGrade = "Non-Impact" And Not sFloatGrade = "Commercial Performance" Then
                Dim iMaxWidth As Single = 0
                Dim iMaxHeight As Single = 0
                ' iHMax is declared per window but is not reset per combination. When no model
                ' branch matches, it keeps the previous combination's value, and its starting 0
                ' means no glass check.
                Dim iHMax As Single = 0
                Dim iWinWidth As Single = 0
                Dim iWinHeight As Single = 0
                Dim pTestReportSizes As CSSharedFunctions.MaxRatingProperties = Nothing
                Dim largestTestedSizeRange As CSSharedFunctions.SizeRange = Nothing
                ' IsCertWin starts True and is cleared as soon as one combination fits, so the
                ' size message requires every combination to be exceeded.
                Dim IsCertWin As Boolean = True

                ' A flipped window may fit a tested size in either orientation.
                Dim IsFlipped As Boolean = CSSharedFunctions.CC_IsFlipDims(common.Windows(iWinPos))
                pTestReportSizes = GetMaxTestReportSizes(common.Windows(iWinPos))

                If Not pTestReportSizes Is Nothing Then
                    For Each testingSizeRange As CSSharedFunctions.SizeRange In pTestReportSizes.SizeRangeCombinations
                        WidthExceeded = False
                        HeightExceeded = False
                        ' bGlassHEx is reset for each combination, so after the loop it reflects
                        ' only the last combination.
                        bGlassHEx = False
                        iMaxWidth = testingSizeRange.width
                        iMaxHeight = testingSizeRange.Height
                        ' Tested sizes and window sizes are rounded with GeneralMath.Round at a
                        ' 1/64 step before they are compared.
                        iMaxWidth = TormeVex.GeneralMath.Round(iMaxWidth, 1 / 64)
                        iMaxHeight = TormeVex.GeneralMath.Round(iMaxHeight, 1 / 64)
                        iWinWidth = TormeVex.GeneralMath.Round(common.Windows(iWinPos).Width, 1 / 64)
                        iWinHeight = TormeVex.GeneralMath.Round(common.Windows(iWinPos).Height, 1 / 64)
                        Dim bIsDH As Boolean = CSSharedFunctions.CC_IsDoubleHung(common.Windows(iWinPos))
                        Dim bIsSH As Boolean = CSSharedFunctions.CC_IsSingleHung(common.Windows(iWinPos))
                        Dim bIsLat As Boolean = CSSharedFunctions.CC_IsLatitude(common.Windows(iWinPos))
                        Dim bIsWQ As Boolean = CSSharedFunctions.CC_IsWindquest(common.Windows(iWinPos))
                        Dim bIsFG As Boolean = CSSharedFunctions.CC_IsForgent(common.Windows(iWinPos))
                        Dim bIsFG2_0 As Boolean = CSSharedFunctions.CC_IsForgent2_0(common.Windows(iWinPos))
                        If bIsDH Or bIsSH Then
                            ' For hung windows, iHMax is the tallest glass allowed per sash: the
                            ' tested height less an allowance for the product line or model,
                            ' halved for two sashes. For a Latitude double hung with a tested
                            ' height of 60, (60 - 5) / 2 gives 27.5, so a first glass 28 tall sets
                            ' bGlassHEx.
                            Dim ModelName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(iWinPos), "Unit", "Model", True, "")
                            'Add the constraint for Latitude Double Hung Windows
                            'Calculate the Sash Height to compare against the current Top and Bottom Sash Heights

                            If bIsLat Then
                                If bIsDH Then
                                    If ModelName = "Replacement : 3 1/4"" Frame" Then
                                        'Estimated prior to inserting into library 8/26/2014
                                        iHMax = (iMaxHeight - 5.4375) / 2
                                    Else
                                        iHMax = ((iMaxHeight - 5) / 2)
                                    End If
                                Else
                                    ' A Latitude that is single hung uses the same allowance of 5
                                    ' as the non-replacement double hung.
                                    iHMax = ((iMaxHeight - 5) / 2)
                                End If
                            ElseIf bIsWQ Then
                                If bIsDH Then
                                    iHMax = ((iMaxHeight - 5.375) / 2)
                                Else
                                    iHMax = ((iMaxHeight - 4.75) / 2)
                                End If
                            ElseIf bIsFG Then
                                If bIsFG2_0 Then
                                    'Subtracting sash surround lengths from maximum height
                                    iHMax = ((iMaxHeight - 6.84375) / 2)
                                Else
                                    iHMax = ((iMaxHeight - 7.625) / 2)
                                End If
                            ElseIf (ModelName = "Sterling" Or ModelName = "XL Sterling" Or ModelName = "Traditional" Or ModelName = "Royal" Or ModelName = "Elite") Then
                                iHMax = ((iMaxHeight - 8.4375) / 2)
                            ElseIf ModelName = "Majesta" Then
                                iHMax = ((iMaxHeight - 10.625) / 2)
                            ElseIf ModelName = "Magnum" Then
                                iHMax = ((iMaxHeight - 10.0625) / 2)
                            ElseIf ModelName = "Old World Classic" Then
                                iHMax = ((iMaxHeight - 10.046875) / 2)
                            End If

                            ' Only the first two glass entries are compared against iHMax.
                            If iHMax > 0 Then
                                If Not IsNothing(common.Windows(iWinPos).glass) AndAlso common.Windows(iWinPos).glass.Count > 0 Then
                                    If common.Windows(iWinPos).glass(0).Height > iHMax Then
                                        bGlassHEx = True
                                    End If

                                    If common.Windows(iWinPos).glass.Count > 1 Then
                                        If common.Windows(iWinPos).glass(1).Height > iHMax Then
                                            bGlassHEx = True
                                        End If
                                    End If

                                End If
                            End If

                        End If

                        ' A tested dimension of zero means that dimension has no limit.
                        If IsFlipped = False Then
                            If iWinWidth > iMaxWidth And Not iMaxWidth = 0 Then WidthExceeded = True
                            If iWinHeight > iMaxHeight And Not iMaxHeight = 0 Then HeightExceeded = True
                        Else
                            'Flipped Dimension Rating Size check
                            Dim bSizeTooLargeWidth As Boolean = False
                            Dim bSizeTooLargeHeight As Boolean = False
                            Dim bSizeTooLargeHeightmod As Boolean = False
                            Dim bSizeTooLargeWidthmod As Boolean = False

                            If (iWinWidth > iMaxWidth) And (Not (iMaxWidth = 0)) Then
                                bSizeTooLargeWidth = True
                            End If
                            If (iWinHeight > iMaxHeight) And (Not (iMaxHeight = 0)) Then
                                bSizeTooLargeHeight = True
                            End If
                            If (iWinWidth > iMaxHeight) And (Not (iMaxHeight = 0)) Then
                                bSizeTooLargeHeightmod = True
                            End If
                            If (iWinHeight > iMaxWidth) And (Not (iMaxWidth = 0)) Then
                                bSizeTooLargeWidthmod = True
                            End If

                            ' A dimension is flagged alone only when it is too large for both
                            ' tested dimensions. Both are flagged when the unit fails each
                            ' orientation. Against 36 x 60, a 40 x 50 unit trips width and
                            ' width-mod, so both are exceeded. A 50 x 30 unit trips only the width
                            ' check and fits as 60 x 36.
                            If (bSizeTooLargeWidth = True) And (bSizeTooLargeHeightmod = True) Then
                                WidthExceeded = True
                            End If
                            If (bSizeTooLargeHeight = True) And (bSizeTooLargeWidthmod = True) Then
                                HeightExceeded = True
                            End If
                            If ((bSizeTooLargeWidth = True) And (bSizeTooLargeHeight = True)) Or ((bSizeTooLargeHeightmod = True) And (bSizeTooLargeWidthmod = True)) Or ((bSizeTooLargeWidth = True) And (bSizeTooLargeWidthmod = True)) Or ((bSizeTooLargeHeight = True) And (bSizeTooLargeHeightmod = True)) Then
                                WidthExceeded = True
                                HeightExceeded = True
                            End If
                        End If

                        ' The flags are written back onto the SizeRange objects held by
                        ' pTestReportSizes.
                        testingSizeRange.WidthExceeded = WidthExceeded
                        testingSizeRange.HeightExceeded = HeightExceeded
                        If WidthExceeded Or HeightExceeded Then
                            ' Holds the rounded tested size of the latest exceeded combination in
                            ' iteration order, not necessarily the largest. It is only used when
                            ' every combination was exceeded, so at that point it is the last
                            ' combination.
                            largestTestedSizeRange = New CSSharedFunctions.SizeRange(iMaxWidth, iMaxHeight)
                            largestTestedSizeRange.WidthExceeded = WidthExceeded
                            largestTestedSizeRange.HeightExceeded = HeightExceeded
                        ElseIf (WidthExceeded = False) And (HeightExceeded = False) Then
                            IsCertWin = False
                        End If
                    Next
                End If

                ' No size message is added when GetMaxTestReportSizes returned Nothing or no
                ' combinations, because largestTestedSizeRange then stays Nothing.
                If IsCertWin AndAlso largestTestedSizeRange IsNot Nothing Then
                    WidthExceeded = largestTestedSizeRange.WidthExceeded
                    HeightExceeded = largestTestedSizeRange.HeightExceeded

                    Dim sMaxFrac As String = ""
                    Dim sMaxHeightFrac As String = ""

                    iMaxWidth = largestTestedSizeRange.width
                    iMaxHeight = largestTestedSizeRange.Height

                    If (WidthExceeded = True Or HeightExceeded = True) And Not bMulledMsg Then
                        sMaxFrac = CommonConstants.Num2Frac(iMaxWidth)
                        sMaxHeightFrac = CommonConstants.Num2Frac(iMaxHeight)
                        bMulledMsg = True
                        If Not IsFlipped Then
                            AddWindowLimitation_Hard("Unit is over maximum for certified unit : " & sMaxFrac & """ x " & sMaxHeightFrac & """" _
                                        & " box size.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", common)
                        Else
                            ' For flipped units the message lists both orientations of the tested
                            ' size.
                            AddWindowLimitation_Hard("Unit is over maximum for certified unit : " & sMaxFrac & """ x " & sMaxHeightFrac & """ or " & sMaxHeightFrac & """ x " & sMaxFrac & """" _
                                        & " box size.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", common)
                        End If
                    End If
                End If
                If bGlassHEx Then

                    ' The message quotes iHMax, the allowed glass height from the last
                    ' combination, as a fraction.
                    Dim sIFrac As String = CommonConstants.Num2Frac(iHMax)

                    AddWindowLimitation_Hard("Unit is over maximum glass height for certified unit : " & sIFrac & """" _
                                    & "  glass height.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", common)
                End If

            End If

        Next

    End Sub

End Class
