''' <summary>
''' Appends timestamped debug entries to a fixed log file, turning windowsets, windows, glass,
''' question and dimension changes, size lists and exceptions into indented text. Every public
''' method builds a header and a body and hands them to WriteLog, which writes only when the log
''' file already exists. Creating that file switches logging on. Free-form bodies from the general,
''' warning and error methods are indented one tab by IndentTextBlock. The object dumps build their
''' own indentation from the shared tab and nl fields. Overloads taking a MethodInfo or
''' StringBuilder reduce to the string versions, using only the method's Name as header, and any
''' entry can carry a stack trace filtered by GetStackTrace.
''' </summary>
Public Class DebugWriter

    ''' <summary>
    ''' Shared by every WriteLog call. Each call assigns a fresh StreamWriter and closes it before
    ''' returning, so the file is not held open between entries.
    ''' </summary>
    Private Shared oWriter As IO.StreamWriter
    ''' <summary>
    ''' Fixed log location. Nothing in this class creates the file, so entries appear only while a
    ''' file already exists at this path, and deleting it turns logging off without touching code.
    ''' </summary>
    Private Shared sPath As String = "C:\ParadigmPlusDebug.log"

    ''' <summary>
    ''' Indentation unit for the object dumps, whose bodies go straight to WriteLog without passing
    ''' through IndentTextBlock.
    ''' </summary>
    Private Shared tab As String = ControlChars.Tab
    ''' <summary>
    ''' A line break followed by a tab, so each field appended with nl starts a new line indented
    ''' one level. Example: tab &amp; "A" &amp; nl &amp; "B" gives a tab, A, CRLF, a tab, B, which
    ''' is why each dump starts its first field with tab.
    ''' </summary>
    Private Shared nl As String = ControlChars.NewLine & ControlChars.Tab

    ''' <summary>
    ''' With the default, only frames whose text contains "ZALDETIA.Paradigm" are kept, ignoring
    ''' case. The trace is taken inside this class, so its own GetStackTrace and WriteLog frames
    ''' also match and always appear. Everything=True keeps every frame.
    ''' </summary>
    Private Shared Function GetStackTrace(Optional ByVal Everything As Boolean = False) As String

        '------------------------------------------------------------------------
        'create a StackTrace object
        '------------------------------------------------------------------------
        Dim oExectTrace As New System.Diagnostics.StackTrace()

        '------------------------------------------------------------------------
        'build a stack for all of Paradigm
        'OR, build a stack for full application trace
        '------------------------------------------------------------------------
        Dim aTrace() As String = Split(oExectTrace.ToString(), "at ")
        ' The raw trace was split on each "at " marker, so each element holds roughly one frame.
        ' The first element is whatever preceded the first marker.
        Dim sbStack As New System.Text.StringBuilder
        Dim i As Integer

        sbStack.Append(" " & ControlChars.NewLine)
        ' These header lines are always present, so the result is never empty even when no frame
        ' passes the filter.
        sbStack.Append("*** STACK TRACE ***" & ControlChars.NewLine)

        If (aTrace.Length > 0) Then
            For i = 0 To aTrace.Length - 1
                ' True copies every trimmed element; Case Else applies the case-insensitive
                ' namespace filter described above.
                Select Case Everything
                    Case True
                        '------------------------------------------------------------------------
                        'we want FULL stack
                        '------------------------------------------------------------------------
                        sbStack.Append(aTrace(i).Trim & ControlChars.NewLine)
                    Case Else
                        '------------------------------------------------------------------------
                        'we don't want entire stack.  Check if this element contains a
                        'my reference to a Paradigm namespace
                        '------------------------------------------------------------------------
                        If (InStr(aTrace(i), "ZALDETIA.Paradigm", CompareMethod.Text) > 0) Then
                            ' Trim drops the indent and the line break that followed the frame in
                            ' the raw trace, and one CRLF is added back so each kept frame sits on
                            ' its own line.
                            sbStack.Append(aTrace(i).Trim & ControlChars.NewLine)
                        End If
                End Select
            Next i
        End If

        ' The block ends with a space rather than a line break; the WriteLine in WriteLog supplies
        ' the closing break.
        sbStack.Append(" ")

        Return sbStack.ToString

    End Function


    ''' <summary>
    ''' Writes one entry: a line with timestamp, " - " and header, then the body exactly as given,
    ''' then the optional trace block. Callers supply all indentation in Header and Body.
    ''' </summary>
    Private Shared Sub WriteLog(ByVal Header As String, ByVal Body As String, Optional ByVal StackTrace As Boolean = False)

        ' DateTime.Now.ToString uses the current culture's default date and time format, so the
        ' prefix depends on the machine's regional settings.
        Dim sMessage As String = DateTime.Now.ToString

        ' Silent no-op when the file is missing. No entry is buffered or written anywhere else.
        If System.IO.File.Exists(sPath) Then
            ' The True argument opens the file for appending, so earlier entries are kept.
            oWriter = New System.IO.StreamWriter(sPath, True)
            oWriter.WriteLine(sMessage & " - " & Header)
            oWriter.WriteLine(Body)
            ' GetStackTrace is called here with its default, so only namespace-matching frames are
            ' written.
            If StackTrace Then oWriter.WriteLine(GetStackTrace)
            ' Closing flushes the entry to disk and releases the file so the next call can reopen
            ' it.
            oWriter.Close()
        End If

    End Sub

    ''' <summary>
    ''' Splits on CRLF, prefixes each line with IndentCount tabs and rejoins with CRLF, leaving no
    ''' break after the last line. Example: "a" &amp; CRLF &amp; "b" with IndentCount 2 gives two
    ''' tabs, a, CRLF, two tabs, b. An empty SourceText is still one line, so the result is
    ''' IndentCount tabs. An IndentCount of zero or less adds nothing, and lines separated only by a
    ''' bare LF stay one line with just its start indented.
    ''' </summary>
    Private Shared Function IndentTextBlock(ByVal SourceText As String, ByVal IndentCount As Integer) As String

        Dim sIndentedText As String = ""
        Dim iCount As Integer = 0

        Dim lines() As String = Split(SourceText, ControlChars.NewLine)

        Dim sCurrentLine As String
        For Each sourceLine As String In lines
            iCount += 1
            sCurrentLine = ""
            For i As Integer = 1 To IndentCount
                sCurrentLine += vbTab
            Next
            sCurrentLine += sourceLine
            sIndentedText += sCurrentLine
            ' iCount counts lines handled so far; comparing it with lines.Length leaves the CRLF
            ' off the final line.
            If iCount <> lines.Length Then
                sIndentedText += vbCrLf
            End If
        Next

        Return sIndentedText

    End Function

    ''' <summary>
    ''' Builds message plus stack trace and recurses into InnerException. Each inner result is
    ''' indented after it has already indented its own inner exceptions, so nesting depth becomes
    ''' tab depth. For A wrapping B wrapping C, A's lines have no tab, B's block, starting with
    ''' "Inner Exception:", has one, and C's has two.
    ''' </summary>
    Private Shared Function GenerateFullExceptionMessage(ByVal SourceException As Exception, ByVal IsInnerException As Boolean) As String

        Dim sReturn As String = ""

        If IsInnerException Then
            sReturn += "Inner Exception:" & vbCrLf
        End If


        ' When an exception was never thrown its StackTrace is Nothing, which VB concatenates as
        ' an empty string, leaving the message followed by CRLF.
        sReturn += SourceException.Message & vbCrLf & SourceException.StackTrace

        If Not IsNothing(SourceException.InnerException) Then
            sReturn += vbCrLf & IndentTextBlock(GenerateFullExceptionMessage(SourceException.InnerException, True), 1)
        End If

        Return sReturn

    End Function

    '-----------------------------------------------------------
    'WRITE GENERAL MESSAGE
    '-----------------------------------------------------------
    Public Overloads Shared Sub WriteGeneralLog(ByVal Header As String, ByVal Body As String, Optional ByVal StackTrace As Boolean = False)
        ' The header is kept unchanged and every body line is indented one tab. The warning and
        ' error variants differ only in the prefix put before the header.
        WriteLog(Header, IndentTextBlock(Body, 1), StackTrace)
    End Sub
    ''' <summary>
    ''' StringBuilder overloads only convert to String and forward, so all formatting stays in the
    ''' string versions.
    ''' </summary>
    Public Overloads Shared Sub WriteGeneralLog(ByVal Header As String, ByVal Body As System.Text.StringBuilder, Optional ByVal StackTrace As Boolean = False)
        WriteGeneralLog(Header, Body.ToString, StackTrace)
    End Sub
    ''' <summary>
    ''' Only the method's Name becomes the header, so same-named methods in different classes
    ''' produce identical headers.
    ''' </summary>
    Public Overloads Shared Sub WriteGeneralLog(ByVal CurrentMethod As System.Reflection.MethodInfo, ByVal Body As String, Optional ByVal StackTrace As Boolean = False)
        WriteGeneralLog(CurrentMethod.Name, Body, StackTrace)
    End Sub
    Public Overloads Shared Sub WriteGeneralLog(ByVal CurrentMethod As System.Reflection.MethodInfo, ByVal Body As System.Text.StringBuilder, Optional ByVal StackTrace As Boolean = False)
        WriteGeneralLog(CurrentMethod.Name, Body.ToString, StackTrace)
    End Sub
    '-----------------------------------------------------------
    'WRITE WARNING MESSAGE
    '-----------------------------------------------------------
    Public Overloads Shared Sub WriteWarningLog(ByVal Header As String, ByVal Body As String, Optional ByVal StackTrace As Boolean = False)
        ' Same as the general entry apart from the "*** WARNING *** - " prefix on the header.
        WriteLog("*** WARNING *** - " & Header, IndentTextBlock(Body, 1), StackTrace)
    End Sub
    Public Overloads Shared Sub WriteWarningLog(ByVal Header As String, ByVal Body As System.Text.StringBuilder, Optional ByVal StackTrace As Boolean = False)
        WriteWarningLog(Header, Body.ToString, StackTrace)
    End Sub
    '-----------------------------------------------------------
    'WRITE ERROR MESSAGE
    '-----------------------------------------------------------
    Public Overloads Shared Sub WriteErrorLog(ByVal Header As String, ByVal Body As String, Optional ByVal StackTrace As Boolean = False)
        WriteLog("*** ERROR *** - " & Header, IndentTextBlock(Body, 1), StackTrace)
    End Sub

    '-----------------------------------------------------------
    'WRITE EXECEPTION ERROR MESSAGE
    '-----------------------------------------------------------
    Public Overloads Shared Sub WriteErrorLog(ByVal CurrentMethod As System.Reflection.MethodInfo, ByVal SourceExecption As System.Exception, Optional ByVal StackTrace As Boolean = False)
        ' The exception body skips IndentTextBlock, so the outer message and trace start at column
        ' zero and only inner exceptions are indented. The header is a fixed prefix plus
        ' CurrentMethod.Name.
        WriteLog("*** EXECEPTION ERROR *** -> " & CurrentMethod.Name, GenerateFullExceptionMessage(SourceExecption, False), StackTrace)
    End Sub

    Public Overloads Shared Sub WriteErrorLog(ByVal Header As String, ByVal Body As System.Text.StringBuilder, Optional ByVal StackTrace As Boolean = False)
        WriteErrorLog(Header, Body.ToString, StackTrace)
    End Sub

    '-----------------------------------------------------------
    'DEBUG - WINDOWSET/WINDOW INFORMATION
    '-----------------------------------------------------------
    Public Shared Sub WriteWindowsetInfo(ByVal windowset As WeltaRia.AWindowset, Optional ByVal StackTrace As Boolean = False)

        ' The header is the display name plus a fixed suffix. The body is indented by tab and nl
        ' rather than IndentTextBlock because this method calls WriteLog directly.
        Dim sHeader As String = windowset.DisplayName & " - Windowset Information"

        '---------------------------------------------------
        'WINDOWSET BODY
        '---------------------------------------------------
        Dim sbBody As New System.Text.StringBuilder
        sbBody.Append(tab & "Display Name: " & windowset.DisplayName)
        sbBody.Append(nl & "Name: " & windowset.Name)
        sbBody.Append(nl & "WSID: " & windowset.WSID.ToString)
        sbBody.Append(nl & "Shape: " & windowset.Shape.ToString)
        sbBody.Append(nl & "Facing: " & windowset.Facing.ToString)
        sbBody.Append(nl & "Always Mirror Mulls: " & windowset.AlwaysMirrorMulls.ToString)
        sbBody.Append(nl & "Grow Size: " & windowset.GrowSize.ToString)
        sbBody.Append(nl & "Dimensions:")
        sbBody.Append(nl & tab & "Start X: " & windowset.StartX.ToString)
        sbBody.Append(nl & tab & "Start Y: " & windowset.StartY.ToString)

        ' Dimensions are walked through the non-generic IEnumerable interface. Those with a Value
        ' of zero or less are left out, so an unset dimension adds no line.
        If Not windowset.Dimensions Is Nothing AndAlso windowset.Dimensions.Count > 0 Then
            For Each oDimension As WeltaRia.Dimension In CType(windowset.Dimensions, System.Collections.IEnumerable)
                If oDimension.Value > 0 Then
                    sbBody.Append(nl & tab & oDimension.DisplayName & ": " & oDimension.Value.ToString)
                End If
            Next
        End If

        ' Only visible layout questions are listed, one level below their heading. The heading
        ' itself is written only when the collection has items.
        If Not windowset.LayoutQuestions Is Nothing AndAlso windowset.LayoutQuestions.Count > 0 Then
            sbBody.Append(nl & "Layout Questions:")
            For Each ques As WeltaRia.Question In CType(windowset.LayoutQuestions, System.Collections.IEnumerable)
                If ques.Visible Then
                    Select Case ques.QuestionType
                        ' Float and Integer questions print CurrentFloatValue through ToString;
                        ' every other type prints CurrentStringValue as stored.
                        Case QuestionTypes.FloatType, QuestionTypes.IntegerType
                            sbBody.Append(nl & tab & ques.DisplayName & ": " & ques.CurrentFloatValue.ToString)
                        Case Else
                            sbBody.Append(nl & tab & ques.DisplayName & ": " & ques.CurrentStringValue)
                    End Select
                End If
            Next
        End If

        WriteLog(sHeader, sbBody.ToString, StackTrace)

    End Sub

    Public Shared Sub WriteWindowInfo(ByVal window As WeltaRia.AWindow, Optional ByVal StackTrace As Boolean = False)

        ' Same layout as the windowset dump but without layout questions. The line labelled Shape
        ' reports WindowType.
        Dim sHeader As String = window.ShortDescription & " - Window Information"

        '---------------------------------------------------
        'WINDOW BODY
        '---------------------------------------------------
        Dim sbBody As New System.Text.StringBuilder
        sbBody.Append(tab & "Short Description: " & window.ShortDescription)
        sbBody.Append(nl & "Sub Unit Type: " & window.SubUnitType.ToString)
        sbBody.Append(nl & "WID: " & window.WID.ToString)
        sbBody.Append(nl & "Shape: " & window.WindowType.ToString)
        sbBody.Append(nl & "Facing: " & window.Facing.ToString)
        sbBody.Append(nl & "Wrap ID: " & window.WrapID.ToString)
        sbBody.Append(nl & "Dimensions:")
        sbBody.Append(nl & tab & "Start X: " & window.StartX.ToString)
        sbBody.Append(nl & tab & "Start Y: " & window.StartY.ToString)

        ' As for windowsets, dimensions whose Value is zero or less are skipped.
        If Not window.Dimensions Is Nothing AndAlso window.Dimensions.Count > 0 Then
            For Each oDimension As WeltaRia.Dimension In CType(window.Dimensions, System.Collections.IEnumerable)
                If oDimension.Value > 0 Then
                    sbBody.Append(nl & tab & oDimension.DisplayName & ": " & oDimension.Value.ToString)
                End If
            Next
        End If

        WriteLog(sHeader, sbBody.ToString, StackTrace)

    End Sub

    ''' <summary>
    ''' Lists each glass as a numbered block. Nothing is written when the glass collection is
    ''' Nothing or empty.
    ''' </summary>
    Public Shared Sub WriteGlassInfo(ByVal window As WeltaRia.AWindow, Optional ByVal StackTrace As Boolean = False)

        Dim sHeader As String = window.ShortDescription & " - Glass Information"

        Dim sbBody As New System.Text.StringBuilder

        If Not IsNothing(window) AndAlso Not IsNothing(window.glass) AndAlso window.glass.Count > 0 Then
            Dim oGlass As WeltaRia.Glass
            Dim iCount As Integer = 1
            For Each oGlass In window.glass
                ' A CRLF goes before every block but the first, so the body neither starts nor
                ' ends with a break.
                If sbBody.Length > 0 Then
                    sbBody.Append(vbCrLf)
                End If
                ' Numbering starts at 1 and follows the collection's enumeration order. Each field
                ' after the number line starts after CRLF and a tab, and the last field has no
                ' trailing break.
                sbBody.Append("Glass #" & iCount.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass Shape: " & oGlass.GlassShape.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass Width: " & oGlass.Width.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass Height: " & oGlass.Height.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass Start X: " & oGlass.StartX.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass Start Y: " & oGlass.StartY.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass DO Width: " & oGlass.DOWidth.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass DO Height: " & oGlass.DOHeight.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass DO Start X: " & oGlass.DOStartX.ToString & vbCrLf & vbTab)
                sbBody.Append("Glass DO Start Y: " & oGlass.DOStartY.ToString)
                iCount += 1
            Next
            ' The body is passed as built, so each "Glass #n" line sits at column zero with its
            ' fields one tab in.
            WriteLog(sHeader, sbBody.ToString, StackTrace)
        End If

    End Sub


    '-----------------------------------------------------------
    'DEBUG - INTERFACE EVENTS
    '-----------------------------------------------------------
    Public Shared Sub WriteWindowSetDimensionChange _
        (ByVal Header As String, _
        ByVal NewDimension As WeltaRia.Dimension, _
        ByVal OldDimension As WeltaRia.Dimension, _
        ByVal windowset As WeltaRia.AWindowset, _
        Optional ByVal StackTrace As Boolean = False)

        ' Nothing is logged when windowset is Nothing. Either dimension may be Nothing, and its
        ' block is then left out.
        Dim sbBody As New System.Text.StringBuilder
        If Not windowset Is Nothing Then
            If Not NewDimension Is Nothing Then
                ' The new block opens with a tab and no break, while the old block opens with nl.
                ' When only the old dimension is given, the body therefore begins with a line
                ' break.
                sbBody.Append(tab & "- New Dimension - ")
                sbBody.Append(nl & tab & "Backend Name: " & NewDimension.BackendName)
                sbBody.Append(nl & tab & "Type: " & NewDimension.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & NewDimension.DisplayName)
                sbBody.Append(nl & tab & "Value: " & NewDimension.Value.ToString)
                sbBody.Append(nl & tab & "Visible: " & NewDimension.Visible.ToString)
                ' Answer details appear only when CurrentAnswer is set and sit one level deeper
                ' than the dimension's own fields.
                If Not NewDimension.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & NewDimension.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & NewDimension.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & NewDimension.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & NewDimension.CurrentAnswer.Visible.ToString)
                End If
            End If
            If Not OldDimension Is Nothing Then
                sbBody.Append(nl & "- Old Dimension - ")
                sbBody.Append(nl & tab & "Backend Name: " & OldDimension.BackendName)
                sbBody.Append(nl & tab & "Type: " & OldDimension.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & OldDimension.DisplayName)
                sbBody.Append(nl & tab & "Value: " & OldDimension.Value.ToString)
                sbBody.Append(nl & tab & "Visible: " & OldDimension.Visible.ToString)
                If Not OldDimension.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & OldDimension.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & OldDimension.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & OldDimension.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & OldDimension.CurrentAnswer.Visible.ToString)
                End If
            End If
            ' The header is the caller's text, " - " and the windowset display name.
            WriteLog(Header & " - " & windowset.DisplayName, sbBody.ToString, StackTrace)
        End If
    End Sub
    Public Shared Sub WriteWindowSetDimensionChange _
        (ByVal CurrentMethod As System.Reflection.MethodInfo, _
        ByVal NewDimension As WeltaRia.Dimension, _
        ByVal OldDimension As WeltaRia.Dimension, _
        ByVal windowset As WeltaRia.AWindowset, _
        Optional ByVal StackTrace As Boolean = False)
        ' Uses CurrentMethod.Name as the header text; the null rules of the string overload still
        ' apply.
        WriteWindowSetDimensionChange(CurrentMethod.Name, NewDimension, OldDimension, windowset, StackTrace)
    End Sub

    Public Shared Sub WriteWindowQuestionChange _
        (ByVal Header As String, _
        ByVal NewQuestion As WeltaRia.Question, _
        ByVal OldQuestion As WeltaRia.Question, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)

        Dim sbBody As New System.Text.StringBuilder
        ' Unlike the dimension variants, this requires NewQuestion as well as window. A change
        ' with only OldQuestion is not logged, and the New block is always present.
        If Not NewQuestion Is Nothing AndAlso Not window Is Nothing Then
            If Not NewQuestion Is Nothing Then
                sbBody.Append(tab & "- New Question -")
                sbBody.Append(nl & tab & "Backend Name: " & NewQuestion.BackendName)
                sbBody.Append(nl & tab & "Type: " & NewQuestion.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & NewQuestion.DisplayName)
                ' Both the string and the float form are printed for every question, whatever its
                ' type.
                sbBody.Append(nl & tab & "Current String Vale: " & NewQuestion.CurrentStringValue)
                sbBody.Append(nl & tab & "Current Float Value: " & NewQuestion.CurrentFloatValue.ToString)
                sbBody.Append(nl & tab & "Visible: " & NewQuestion.Visible.ToString)
                If Not NewQuestion.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & NewQuestion.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & NewQuestion.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & NewQuestion.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & NewQuestion.CurrentAnswer.Visible.ToString)
                End If
            End If
            If Not OldQuestion Is Nothing Then
                sbBody.Append(nl & "- Old Question -")
                sbBody.Append(nl & tab & "Backend Name: " & OldQuestion.BackendName)
                sbBody.Append(nl & tab & "Type: " & OldQuestion.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & OldQuestion.DisplayName)
                sbBody.Append(nl & tab & "Current String Vale: " & OldQuestion.CurrentStringValue)
                sbBody.Append(nl & tab & "Current Float Value: " & OldQuestion.CurrentFloatValue.ToString)
                sbBody.Append(nl & tab & "Visible: " & OldQuestion.Visible.ToString)
                If Not OldQuestion.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & OldQuestion.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & OldQuestion.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & OldQuestion.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & OldQuestion.CurrentAnswer.Visible.ToString)
                End If
            End If
            ' The header is the caller's text, " - " and the window's ShortDescription.
            WriteLog(Header & " - " & window.ShortDescription, sbBody.ToString, StackTrace)
        End If
    End Sub
    Public Shared Sub WriteWindowQuestionChange _
        (ByVal CurrentMethod As System.Reflection.MethodInfo, _
        ByVal NewQuestion As WeltaRia.Question, _
        ByVal OldQuestion As WeltaRia.Question, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)
        WriteWindowQuestionChange(CurrentMethod.Name, NewQuestion, OldQuestion, window, StackTrace)
    End Sub
    Public Shared Sub WriteWindowDimensionChange _
        (ByVal Header As String, _
        ByVal NewDimension As WeltaRia.Dimension, _
        ByVal OldDimension As WeltaRia.Dimension, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)
        Dim sbBody As New System.Text.StringBuilder
        ' Same structure as the windowset dimension change, but skipped only when window is
        ' Nothing and headed with the window's ShortDescription.
        If Not window Is Nothing Then
            If Not NewDimension Is Nothing Then
                sbBody.Append(tab & "- New Dimension -")
                sbBody.Append(nl & tab & "Backend Name: " & NewDimension.BackendName)
                sbBody.Append(nl & tab & "Type: " & NewDimension.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & NewDimension.DisplayName)
                sbBody.Append(nl & tab & "Value: " & NewDimension.Value.ToString)
                sbBody.Append(nl & tab & "Visible: " & NewDimension.Visible.ToString)
                If Not NewDimension.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & NewDimension.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & NewDimension.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & NewDimension.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & NewDimension.CurrentAnswer.Visible.ToString)
                End If
            End If
            If Not OldDimension Is Nothing Then
                sbBody.Append(nl & "- Old Dimension -")
                sbBody.Append(nl & tab & "Backend Name: " & OldDimension.BackendName)
                sbBody.Append(nl & tab & "Type: " & OldDimension.QuestionType.ToString)
                sbBody.Append(nl & tab & "Dispaly Name: " & OldDimension.DisplayName)
                sbBody.Append(nl & tab & "Value: " & OldDimension.Value.ToString)
                sbBody.Append(nl & tab & "Visible: " & OldDimension.Visible.ToString)
                If Not OldDimension.CurrentAnswer Is Nothing Then
                    sbBody.Append(nl & tab & "<<<- Current Answer Details ->>>")
                    sbBody.Append(nl & tab & tab & "Backend Name: " & OldDimension.CurrentAnswer.BackendName)
                    sbBody.Append(nl & tab & tab & "Display Name: " & OldDimension.CurrentAnswer.DisplayName)
                    sbBody.Append(nl & tab & tab & "String Value: " & OldDimension.CurrentAnswer.StringValue)
                    sbBody.Append(nl & tab & tab & "Visible: " & OldDimension.CurrentAnswer.Visible.ToString)
                End If
            End If
            WriteLog(Header & " - " & window.ShortDescription, sbBody.ToString, StackTrace)
        End If
    End Sub
    Public Shared Sub WriteWindowDimensionChange _
        (ByVal CurrentMethod As System.Reflection.MethodInfo, _
        ByVal NewDimension As WeltaRia.Dimension, _
        ByVal OldDimension As WeltaRia.Dimension, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)
        WriteWindowDimensionChange(CurrentMethod.Name, NewDimension, OldDimension, window, StackTrace)
    End Sub


    Public Shared Sub WriteFilterStandardSize _
        (ByVal Header As String, _
        ByVal SizeList() As String, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)

        Dim sbBody As New System.Text.StringBuilder
        ' Nothing is written when SizeList or window is Nothing, or when the list is empty.
        If Not SizeList Is Nothing AndAlso Not window Is Nothing Then
            If Not SizeList Is Nothing AndAlso SizeList.Length > 0 Then
                ' UBound gives the last index, so every size is written. The first follows a tab,
                ' and each later one starts a new tab-indented line. Example: {"24x36","30x48"}
                ' gives tab, 24x36, CRLF, tab, 30x48.
                For i As Integer = 0 To UBound(SizeList)
                    If i <> 0 Then
                        sbBody.Append(nl)
                    Else
                        sbBody.Append(tab)
                    End If
                    sbBody.Append(SizeList(i))
                Next
            End If
            ' The body is empty only for an empty list; a list holding just empty strings still
            ' yields tabs and is logged.
            If sbBody.Length > 0 Then
                WriteLog(Header & " - " & window.ShortDescription, sbBody.ToString, StackTrace)
            End If
        End If

    End Sub

    Public Shared Sub WriteFilterStandardSize _
        (ByVal CurrentMethod As System.Reflection.MethodInfo, _
        ByVal SizeList() As String, _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)
        WriteFilterStandardSize(CurrentMethod.Name, SizeList, window, StackTrace)
    End Sub

    Public Shared Sub WriteFilterStandardSize _
        (ByVal Header As String, _
        ByVal SizeList As List(Of String), _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)

        ' Same output as the array overload, indexed through Count for a List(Of String).
        Dim sbBody As New System.Text.StringBuilder
        If Not SizeList Is Nothing AndAlso Not window Is Nothing Then
            If Not SizeList Is Nothing AndAlso SizeList.Count > 0 Then
                For i As Integer = 0 To SizeList.Count - 1
                    If i <> 0 Then
                        sbBody.Append(nl)
                    Else
                        sbBody.Append(tab)
                    End If
                    sbBody.Append(SizeList(i))
                Next
            End If
            If sbBody.Length > 0 Then
                WriteLog(Header & " - " & window.ShortDescription, sbBody.ToString, StackTrace)
            End If
        End If

    End Sub

    Public Shared Sub WriteFilterStandardSize _
        (ByVal CurrentMethod As System.Reflection.MethodInfo, _
        ByVal SizeList As List(Of String), _
        ByVal window As WeltaRia.AWindow, _
        Optional ByVal StackTrace As Boolean = False)
        WriteFilterStandardSize(CurrentMethod.Name, SizeList, window, StackTrace)
    End Sub

End Class
