' Customizes product descriptions, lead-time lookup and report sizes by extending
' NonCS_Description. Desc_OverrideDescriptionIndividualLine can swap in a windowset name before
' the base class formats the line. DescBuild_ModifyPrintableFromAttributes picks one value from a
' "{}"-separated list of "Key=Value" entries. For an additional line item it keys on a cleaned
' product code, and otherwise on the series of the top-level window. ReportRO writes the overall
' unit size and a half-inch-larger opening size onto the common object.
Imports WeltaRia

Public Class Description
    Inherits NonCS_Description

#Region "Run Custom Description Check"
#End Region



    ''' <summary>
    ''' Groups descriptions under their lead time; the sorted dictionary keeps lead times ascending.
    ''' A Nothing list is left alone, and a repeated description is appended again rather than
    ''' skipped.
    ''' </summary>
    Private Sub AddToLeadTimeList(ByRef LeadTimeList As System.Collections.Generic.SortedDictionary(Of Integer, System.Collections.Generic.List(Of String)), ByVal Leadtime As Integer, ByVal Description As String)
        If LeadTimeList Is Nothing Then Exit Sub

        If Not LeadTimeList.ContainsKey(Leadtime) Then
            LeadTimeList.Add(Leadtime, New System.Collections.Generic.List(Of String))
        End If
        LeadTimeList(Leadtime).Add(Description)
    End Sub


    ''' <summary>
    ''' Replaces whatever dictionary the caller passed with a new empty one on every call, so
    ''' earlier entries are discarded. The returned lead time comes entirely from the base class.
    ''' </summary>
    Public Function GetLeadTimeCommonWithOptions(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal BaseLeadTime As Integer, ByRef LeadTimeList As System.Collections.Generic.SortedDictionary(Of Integer, System.Collections.Generic.List(Of String))) As Integer
        LeadTimeList = New System.Collections.Generic.SortedDictionary(Of Integer, System.Collections.Generic.List(Of String))
        Return MyBase.GetLeadTimeCommon(SourceCommon, BaseLeadTime)

    End Function

    ''' <summary>
    ''' The Product substitution runs only when RunCustomDescription returns False. The base
    ''' override runs in every case, receiving either the original or the substituted line.
    ''' </summary>
    Public Overrides Function Desc_OverrideDescriptionIndividualLine(ByVal strDescriptionGroupName As String, ByVal strLine As String, ByVal DescGroup As NonCS_Description.clsDescriptionGroup, ByVal SourceCommon As WeltaRia.VSACommon) As String

        If RunCustomDescription() = False Then

            If strDescriptionGroupName IsNot Nothing Then
                ' Contains is case-sensitive and matches anywhere in the group name, so
                ' "ProductLine" also qualifies. Reading Windows(0) assumes SourceCommon holds at
                ' least one window.
                If strDescriptionGroupName.Contains("Product") Then
                    'use the windowset name of the first window
                    strLine = SourceCommon.Windows(0).ParentWindowset.Name
                End If
            End If
        End If

        Return MyBase.Desc_OverrideDescriptionIndividualLine(strDescriptionGroupName, strLine, DescGroup, SourceCommon)

    End Function



#Region "Additional Line Item"






#End Region

#Region "Question and Answer"






    Private Sub DescBuild_ModifyPrintableFromAttributes(ByVal oCommon As WeltaRia.AVSACommon, _
                                                        ByVal oWindow As WeltaRia.AWindow, _
                                                        ByRef strPrintable As String, _
                                                        ByRef strPrintableAttributes As String, _
                                                         Optional ByRef bAdditionalLineItemMatches As Boolean = False)

        'Basically, this function clears shortdesc if the question level
        'shortdesc contains an non-matching internal=true physical

        bAdditionalLineItemMatches = False
        If oWindow Is Nothing Then Exit Sub

        ' Walks up ParentWindow links so the series lookup below always uses the top-level window,
        ' even when a child window is passed in.
        Dim oMainWindow As WeltaRia.Window = oWindow
        Do Until oMainWindow.ParentWindow Is Nothing
            oMainWindow = oMainWindow.ParentWindow
        Loop
        If strPrintableAttributes <> "" Then

            'Special situation, NONE compared to Internal = True in attribute
            If strPrintableAttributes.Contains("Internal=TRUE") And strPrintable.Contains("Internal") = False Then

                ' Attributes that demand an internal physical, when the current printable does not
                ' mention Internal, suppress the text entirely.
                strPrintable = "NONE"

            Else 'default

                ' VB Split treats the whole "{}" string as one delimiter, giving entries such as
                ' "Key=Value".
                Dim aryPrint() As String = Split(strPrintableAttributes, "{}")

                ' A common with no windows is treated as an additional line item.
                If oCommon.Windows.Count = 0 Then
                    'additional line item: use the entry for the product code

                    Dim strLeadComponent As String = DescBuild_ReturnAdditionalLineItem_WildcardLookup(oCommon.ProductCode)
                    strLeadComponent = Replace(strLeadComponent, " with ", " With ")
                    ' Normalizes the looked-up name into an attribute key. For example, "Grille
                    ' with Trim (A)" becomes "Grille With Trim (A)", then "GrilleWithTrim(A)",
                    ' then "GrilleWithTrimA".
                    strLeadComponent = Replace(strLeadComponent, " ", "")
                    strLeadComponent = Replace(strLeadComponent, "/", "")
                    strLeadComponent = Replace(strLeadComponent, "\", "")
                    strLeadComponent = Replace(strLeadComponent, "-", "")
                    strLeadComponent = Replace(strLeadComponent, "&", "")
                    strLeadComponent = Replace(strLeadComponent, "(", "")
                    strLeadComponent = Replace(strLeadComponent, ")", "")
                    strLeadComponent = Replace(strLeadComponent, "*", "")

                    Dim bFoundIt As Boolean = False
                    For Each strControlDimensions As String In aryPrint
                        ' Only a key followed directly by "=" matches. "GrilleWithTrimA=Brass"
                        ' yields "Brass" and flags the line item as matched.
                        If strControlDimensions.StartsWith(strLeadComponent & "=") Then
                            strPrintable = Replace(strControlDimensions, strLeadComponent & "=", "")
                            bFoundIt = True
                            bAdditionalLineItemMatches = True
                            Exit For
                        End If
                    Next

                    ' With no matching key the printable becomes "NONE" and
                    ' bAdditionalLineItemMatches stays False.
                    If bFoundIt = False Then
                        strPrintable = "NONE"
                    End If

                Else

                    'use the entry for the series of the main window
                    Dim strWindowStyle As String = oMainWindow.SeriesName

                    ' For example, "Casement Series" becomes "Casement".
                    strWindowStyle = Replace(strWindowStyle, " Series", "")


                    For Each strControlDimensions As String In aryPrint
                        ' If no entry matches the series, strPrintable keeps its incoming value,
                        ' unlike the product-code branch, which forces "NONE".
                        If strControlDimensions.StartsWith(strWindowStyle) Then
                            strPrintable = Replace(strControlDimensions, strWindowStyle & "=", "")
                            Exit For
                        End If
                    Next

                End If

            End If

        Else

            'we are currently displaying the additional line item
            If oCommon.Windows.Count = 0 Then
                ' Empty attributes blank the additional line item; window lines keep their
                ' printable unchanged.
                strPrintable = "NONE"
            End If

        End If

    End Sub





    ''' <summary>
    ''' Builds a Q&amp;A entry with empty answer text, ready to be filled in later.
    ''' </summary>
    Private Function DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(ByVal strWindowIdentifier As String, ByVal strSubunitName As String, ByVal strGroupName As String, ByVal iQASequence As Integer) As clsDescrQAInfoMilenix

        Dim oDQ As New clsDescrQAInfoMilenix
        oDQ.WindowIdentifier = strWindowIdentifier
        oDQ.SubUnitName = strSubunitName
        oDQ.GroupName = strGroupName
        oDQ.AnswerText = ""
        oDQ.QASequence = iQASequence

        Return oDQ

    End Function


#End Region

#Region "REPORT REQUIREMENTS"
    Public Sub ReportRO(ByVal SourceCommon As WeltaRia.AVSACommon)

        'this is a modified copy of the function in the base class
        'we must add 1/2 inch to each dimension to compensate
        'for the limitation of saving as an integer in our database
        Dim dblW As Single = 0
        Dim dblH As Single = 0
        Dim strOverAll As String
        Dim dblMainW As Single = 0
        Dim dblMainH As Single = 0

        For Each W As WeltaRia.Windowset In SourceCommon.WindowSets
            ' Extents are the largest right and bottom edges measured from zero, not from the
            ' smallest start. For example, widths 36 at X=0 and 24 at X=36 give 60.
            If W.StartX + W.Width > dblW Then
                dblW = W.StartX + W.Width
            End If
            If W.StartY + W.Height > dblH Then
                dblH = W.StartY + W.Height
            End If
        Next
        ' Chr(34) is a double quote, so 60 by 48 produces 60" x 48". With no windowsets this gives
        ' 0" x 0" and an opening of 0.5" x 0.5".
        SourceCommon.OverAllUnitSize = dblW & Chr(34) & " x " & dblH & Chr(34)
        dblMainW = dblW + 0.5
        dblMainH = dblH + 0.5
        ' The Single is converted to text implicitly, so 60.5 prints as "60.5".
        strOverAll = dblMainW
        Dim strOverAll1 As String
        strOverAll1 = dblMainH

        SourceCommon.OverallRO = strOverAll & Chr(34) & " x " & strOverAll1 & Chr(34)

    End Sub

#End Region

#Region "Private Classes"




#End Region

#Region "NONCS DESCRIPTIONS"
#End Region

End Class
