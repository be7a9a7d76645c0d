' Copies a stored comma-separated list of rating and certification values into separate questions
' of an overall-performance group, then decides which of those questions to show. The list comes
' from the group's "Rating and Certification Info" question and is split, trimmed and written by
' position before any visibility is decided, so values are filled even when nothing is shown. When
' the back-end answer to "Display Current Overall PG Rating Info." is "Yes", the filled questions
' are shown and locked, with metric ones only for a metric DP. When "Manually Enter Rating Info."
' is also "Yes", the starred copies and the notes questions are shown. Visibility is only ever
' switched on here and never off, so hidden questions stay as they were before the call.
Imports WeltaRia
Imports WeltaRia.Utilities
Imports ZALDETIA

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary


#Region " Object (Sub) Mull "

    ''' <summary>
    ''' Works on the group passed in and changes its questions in place; ByRef is not used to
    ''' replace the group itself. The override and metric flags are read from oSMG.WIDs(0) alone, so
    ''' oSMG.WIDs must hold at least one entry, and any later entries have no effect here.
    ''' </summary>
    Private Sub FilterOverallPerformance(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef oOverallPerformanceGroup As QuestionGroup)
        ' A missing group is a quiet no-op. Nothing is filled and nothing is shown, and the
        ' back-end values are not read.
        If oOverallPerformanceGroup Is Nothing Then Exit Sub
        ' The override flag is computed once here and reused for the Air Infiltration rule further
        ' down. The "Manually Enter Rating Info." check inside the Yes branch calls the same
        ' helper again instead of using this variable.
        Dim blnAuthPerformanceInfoOverride As Boolean = CC_IsAuthPerformanceInfoOverride(oSMG.WIDs(0))
        ' This display switch is revealed from the override flag alone. It does not depend on the
        ' back-end answer read next, so a user with the override can see the switch even while the
        ' rating questions stay hidden.
        If blnAuthPerformanceInfoOverride AndAlso oOverallPerformanceGroup.Questions("Display Current Overall PG Rating Info.") IsNot Nothing Then
            oOverallPerformanceGroup.Questions("Display Current Overall PG Rating Info.").Visible = True
        End If

        ' This answer gates the whole show-and-lock block below. Only the exact text "Yes" opens
        ' it; any other answer, including the "" passed as the last argument, leaves every rating
        ' question at its prior visibility.
        Dim strBEMPerfAll As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Performance", "Display Current Overall PG Rating Info.", True, "")
        ' This lookup has no IsNot Nothing guard, unlike every other lookup in this method. The
        ' group is therefore expected to contain a "Rating and Certification Info" question.
        Dim strRatingInfo As String = oOverallPerformanceGroup.Questions("Rating and Certification Info").CurrentStringValue
        ' An empty stored value is replaced with a comma list made only of N/A entries. That way
        ' the positional writes below put N/A into the fields instead of leaving their old values
        ' in place.
        If strRatingInfo = "" Then strRatingInfo = "N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A"

        ' The list's position is its meaning. Entry k always goes to the same question, so new
        ' fields must be appended at the end, after index 25, or every later field would receive
        ' its neighbour's value.
        Dim strAll() As String = Split(strRatingInfo, ",")
        ' Each entry k is written only when UBound is greater than k, so the list must have an
        ' entry after it. For "A,B,C", UBound is 2: R&D Test No. gets "A" and A440-08 gets "B".
        ' The "C" at index 2 is not written to ASTM E 1886/1996, because the test for it is UBound
        ' > 2. A value with no comma has UBound 0 and writes nothing. Each question is guarded
        ' because the group may lack it.
        If UBound(strAll) > 0 Then If oOverallPerformanceGroup.Questions("R&D Test No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("R&D Test No.").CurrentStringValue = Trim(strAll(0))
        ' Index 1 holds the 2008 edition of the window standard. The 2011 and 2017 editions sit
        ' much later in the list, at 13 and 14, so list order does not follow edition order.
        If UBound(strAll) > 1 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08").CurrentStringValue = Trim(strAll(1))
        If UBound(strAll) > 2 Then If oOverallPerformanceGroup.Questions("ASTM E 1886/1996") IsNot Nothing Then oOverallPerformanceGroup.Questions("ASTM E 1886/1996").CurrentStringValue = Trim(strAll(2))
        ' Indexes 3 to 7 carry the report and approval numbers. All of them are trimmed before
        ' they are stored, so surrounding spaces in the stored list never reach the questions.
        If UBound(strAll) > 3 Then If oOverallPerformanceGroup.Questions("Test Report No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Test Report No.").CurrentStringValue = Trim(strAll(3))
        If UBound(strAll) > 4 Then If oOverallPerformanceGroup.Questions("Hallmark No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Hallmark No.").CurrentStringValue = Trim(strAll(4))
        If UBound(strAll) > 5 Then If oOverallPerformanceGroup.Questions("Florida Approval No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Florida Approval No.").CurrentStringValue = Trim(strAll(5))
        If UBound(strAll) > 6 Then If oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.").CurrentStringValue = Trim(strAll(6))
        If UBound(strAll) > 7 Then If oOverallPerformanceGroup.Questions("Miami-Dade Approval No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Miami-Dade Approval No.").CurrentStringValue = Trim(strAll(7))
        ' Indexes 8 and 9 fill only the metric positive and negative DP questions. No index fills
        ' the non-metric "Current Calculated Positive/Negative DP Rating" or "Current Calculated
        ' PG Rating" questions, so those keep whatever value they already hold when they are shown
        ' below.
        If UBound(strAll) > 8 Then If oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)").CurrentStringValue = Trim(strAll(8))
        If UBound(strAll) > 9 Then If oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)").CurrentStringValue = Trim(strAll(9))
        If UBound(strAll) > 10 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").CurrentStringValue = Trim(strAll(10))
        If UBound(strAll) > 11 Then If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)").CurrentStringValue = Trim(strAll(11))
        ' Index 12 fills the Canadian air question. Below, that question is shown only for a
        ' metric DP, even though it is filled whether or not the DP is metric.
        If UBound(strAll) > 12 Then If oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration") IsNot Nothing Then oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration").CurrentStringValue = Trim(strAll(12))

        ' Indexes 13 to 24 come after the first metric block. Their writes follow the same guard,
        ' so a list that stops at any point leaves the later questions untouched.
        If UBound(strAll) > 13 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11").CurrentStringValue = Trim(strAll(13))
        If UBound(strAll) > 14 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17").CurrentStringValue = Trim(strAll(14))
        If UBound(strAll) > 15 Then If oOverallPerformanceGroup.Questions("CSA A440 S1-09") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-09").CurrentStringValue = Trim(strAll(15))
        If UBound(strAll) > 16 Then If oOverallPerformanceGroup.Questions("CSA A440 S1-17") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-17").CurrentStringValue = Trim(strAll(16))
        If UBound(strAll) > 17 Then If oOverallPerformanceGroup.Questions("TAS 201-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 201-94").CurrentStringValue = Trim(strAll(17))
        If UBound(strAll) > 18 Then If oOverallPerformanceGroup.Questions("TAS 202-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 202-94").CurrentStringValue = Trim(strAll(18))
        If UBound(strAll) > 19 Then If oOverallPerformanceGroup.Questions("TAS 203-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 203-94").CurrentStringValue = Trim(strAll(19))
        If UBound(strAll) > 20 Then If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure").CurrentStringValue = Trim(strAll(20))
        ' Index 21 fills the overall PG rating that is shown and locked in the Yes branch. Index
        ' 22 fills Air Infiltration, which is shown there only with the override flag.
        If UBound(strAll) > 21 Then If oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating").CurrentStringValue = Trim(strAll(21))
        If UBound(strAll) > 22 Then If oOverallPerformanceGroup.Questions("Air Infiltration") IsNot Nothing Then oOverallPerformanceGroup.Questions("Air Infiltration").CurrentStringValue = Trim(strAll(22))
        If UBound(strAll) > 23 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").CurrentStringValue = Trim(strAll(23))
        ' Indexes 23 and 24 hold the metric values for the 2017 and 2011 editions. Together with
        ' index 10 for 2008, they are the three metric standard questions revealed under
        ' blnIsMetric below.
        If UBound(strAll) > 24 Then If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").CurrentStringValue = Trim(strAll(24))
        ' Index 25 holds the CSA A440 S1-19 value, the edition after the S1-17 value written
        ' from index 16.
        If UBound(strAll) >= 25 Then If oOverallPerformanceGroup.Questions("CSA A440 S1-19") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-19").CurrentStringValue = Trim(strAll(25))


        ' Everything from here to the end depends on the back-end display answer. The values
        ' written above stay in place whether or not this branch runs.
        If strBEMPerfAll = "Yes" Then

            ' The metric flag is read only inside this branch. It decides whether each "(metric)"
            ' question, and the Canadian air question, is shown alongside its non-metric
            ' counterpart.
            Dim blnIsMetric As Boolean = CC_IsMetricDP(oSMG.WIDs(0))
            ' The manual-entry switch is revealed only when the display answer is "Yes" and the
            ' override holds. Its back-end answer is still read below even when the switch itself
            ' is not shown.
            If CC_IsAuthPerformanceInfoOverride(oSMG.WIDs(0)) AndAlso oOverallPerformanceGroup.Questions("Manually Enter Rating Info.") IsNot Nothing Then
                oOverallPerformanceGroup.Questions("Manually Enter Rating Info.").Visible = True
            End If

            ' These three approval questions are looked up here, but nothing later in the method
            ' changes them. Their visibility and lock state are left as they were.
            Dim oManualRatingInfoApproval As Question = oOverallPerformanceGroup.Questions("Manually Entered Rating Info. Approval")
            Dim oManualRatingInfoApprovedBy As Question = oOverallPerformanceGroup.Questions("Manually Entered Rating Info. Approved By")
            Dim oManualRatingInfoApprovalComments As Question = oOverallPerformanceGroup.Questions("Manually Entered Rating Info. Approval Comments")

            ' In a single-line If, every statement joined by ":" belongs to the Then part.
            ' Visible, Locked and CommonLocked are therefore all set together, and all three are
            ' skipped when the question is missing. Moving one of them to its own line would run
            ' it unguarded.
            If oOverallPerformanceGroup.Questions("Current Calculated PG Rating") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated PG Rating").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated PG Rating").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated PG Rating").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating").CommonLocked = CommonLock.Locked
            ' Metric DP questions are shown and locked only for a metric DP. For a non-metric DP
            ' they keep the values written from indexes 8 and 9 but are not revealed here.
            If blnIsMetric Then
                If oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric)").CommonLocked = CommonLock.Locked
                If oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric)").CommonLocked = CommonLock.Locked
            End If
            ' The same three-step show-and-lock pattern repeats for each filled field, in an order
            ' unrelated to the list positions. The order has no effect, since each question is
            ' handled on its own.
            If oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating").Visible = True : oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating").Locked = True : oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("R&D Test No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("R&D Test No.").Visible = True : oOverallPerformanceGroup.Questions("R&D Test No.").Locked = True : oOverallPerformanceGroup.Questions("R&D Test No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08").CommonLocked = CommonLock.Locked

            ' The metric editions of the window standard follow the same metric rule as the DP
            ' ratings. They are revealed together only when blnIsMetric is True.
            If blnIsMetric Then
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").CommonLocked = CommonLock.Locked
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").CommonLocked = CommonLock.Locked
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Visible = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Locked = True : oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").CommonLocked = CommonLock.Locked
            End If
            ' CSA A440 S1-19 is shown and locked with the value taken from index 25 of the
            ' stored list.
            If oOverallPerformanceGroup.Questions("CSA A440 S1-19") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-19").Visible = True : oOverallPerformanceGroup.Questions("CSA A440 S1-19").Locked = True : oOverallPerformanceGroup.Questions("CSA A440 S1-19").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("CSA A440 S1-17") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-17").Visible = True : oOverallPerformanceGroup.Questions("CSA A440 S1-17").Locked = True : oOverallPerformanceGroup.Questions("CSA A440 S1-17").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("CSA A440 S1-09") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-09").Visible = True : oOverallPerformanceGroup.Questions("CSA A440 S1-09").Locked = True : oOverallPerformanceGroup.Questions("CSA A440 S1-09").CommonLocked = CommonLock.Locked
            ' ASTM, TAS, report and approval-number questions are shown and locked regardless of
            ' the metric flag or the override.
            If oOverallPerformanceGroup.Questions("ASTM E 1886/1996") IsNot Nothing Then oOverallPerformanceGroup.Questions("ASTM E 1886/1996").Visible = True : oOverallPerformanceGroup.Questions("ASTM E 1886/1996").Locked = True : oOverallPerformanceGroup.Questions("ASTM E 1886/1996").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("TAS 201-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 201-94").Visible = True : oOverallPerformanceGroup.Questions("TAS 201-94").Locked = True : oOverallPerformanceGroup.Questions("TAS 201-94").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("TAS 202-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 202-94").Visible = True : oOverallPerformanceGroup.Questions("TAS 202-94").Locked = True : oOverallPerformanceGroup.Questions("TAS 202-94").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("TAS 203-94") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 203-94").Visible = True : oOverallPerformanceGroup.Questions("TAS 203-94").Locked = True : oOverallPerformanceGroup.Questions("TAS 203-94").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Test Report No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Test Report No.").Visible = True : oOverallPerformanceGroup.Questions("Test Report No.").Locked = True : oOverallPerformanceGroup.Questions("Test Report No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Hallmark No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Hallmark No.").Visible = True : oOverallPerformanceGroup.Questions("Hallmark No.").Locked = True : oOverallPerformanceGroup.Questions("Hallmark No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Florida Approval No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Florida Approval No.").Visible = True : oOverallPerformanceGroup.Questions("Florida Approval No.").Locked = True : oOverallPerformanceGroup.Questions("Florida Approval No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.").Visible = True : oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.").Locked = True : oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Miami-Dade Approval No.") IsNot Nothing Then oOverallPerformanceGroup.Questions("Miami-Dade Approval No.").Visible = True : oOverallPerformanceGroup.Questions("Miami-Dade Approval No.").Locked = True : oOverallPerformanceGroup.Questions("Miami-Dade Approval No.").CommonLocked = CommonLock.Locked
            If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure").Visible = True : oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure").Locked = True : oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure").CommonLocked = CommonLock.Locked
            ' Air Infiltration is the one filled field that also needs the override flag. It uses
            ' And rather than AndAlso, so both sides are evaluated. That is harmless here because
            ' the flag is a plain Boolean, and the lookup is guarded either way.
            If oOverallPerformanceGroup.Questions("Air Infiltration") IsNot Nothing And blnAuthPerformanceInfoOverride Then oOverallPerformanceGroup.Questions("Air Infiltration").Visible = True : oOverallPerformanceGroup.Questions("Air Infiltration").Locked = True : oOverallPerformanceGroup.Questions("Air Infiltration").CommonLocked = CommonLock.Locked
            ' The metric water-penetration question and the Canadian air question are revealed
            ' only for a metric DP, matching the other metric questions above.
            If blnIsMetric Then
                If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)").Visible = True : oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)").Locked = True : oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric)").CommonLocked = CommonLock.Locked
                If oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration") IsNot Nothing Then oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration").Visible = True : oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration").Locked = True : oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration").CommonLocked = CommonLock.Locked
            End If


            ' This read sits inside the display branch, so manual entry has effect only when the
            ' display answer is also "Yes". A "Yes" manual answer on its own reveals nothing.
            Dim strBEMPerfNote As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Performance", "Manually Enter Rating Info.", True, "")
            ' Only the exact text "Yes" reveals the notes and starred questions. Any other answer
            ' leaves them at their prior visibility.
            If strBEMPerfNote = "Yes" Then
                If oOverallPerformanceGroup.Questions("Performance Notes") IsNot Nothing Then
                    oOverallPerformanceGroup.Questions("Performance Notes").Visible = True
                End If

                ' The notes answer is read from the back end and not from the Performance Notes
                ' question in this group. The description question therefore follows the stored
                ' answer, even if the on-screen value differs.
                Dim strBEMPerfNotesOP As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Performance", "Performance Notes", True, "")
                ' The free-text description is revealed only when the stored notes answer is
                ' exactly "Other" and the description question exists.
                If strBEMPerfNotesOP = "Other" AndAlso oOverallPerformanceGroup.Questions("Other Performance Notes Description") IsNot Nothing Then
                    oOverallPerformanceGroup.Questions("Other Performance Notes Description").Visible = True
                End If

                ' Each starred question is the manual-entry counterpart of a locked calculated
                ' question shown above. Here they are only made visible; nothing in this method
                ' sets Locked or CommonLocked on them.
                If oOverallPerformanceGroup.Questions("Current Calculated PG Rating *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated PG Rating *").Visible = True
                If oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating *").Visible = True
                If oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating *").Visible = True
                ' The starred metric DP questions follow the same metric rule as their calculated
                ' counterparts. They appear only when blnIsMetric is True.
                If blnIsMetric Then
                    If oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Positive DP Rating (metric) *").Visible = True
                    If oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Negative DP Rating (metric) *").Visible = True
                End If
                ' The starred overall rating, R&D and standard-edition questions are revealed
                ' whatever the metric flag, matching the non-metric calculated set above.
                If oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Current Calculated Overall PG Rating *").Visible = True
                If oOverallPerformanceGroup.Questions("R&D Test No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("R&D Test No. *").Visible = True
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 *").Visible = True
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 *").Visible = True
                If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 *").Visible = True
                ' The starred metric editions of the window standard are revealed only for a
                ' metric DP, as their locked counterparts are.
                If blnIsMetric Then
                    If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *").Visible = True
                    If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *").Visible = True
                    If oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *").Visible = True
                End If
                ' The starred test-standard and approval-number questions are revealed whatever
                ' the metric flag, one lookup per question.
                If oOverallPerformanceGroup.Questions("ASTM E 1886/1996 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("ASTM E 1886/1996 *").Visible = True
                If oOverallPerformanceGroup.Questions("CSA A440 S1-19 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-19 *").Visible = True
                If oOverallPerformanceGroup.Questions("CSA A440 S1-17 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-17 *").Visible = True
                If oOverallPerformanceGroup.Questions("CSA A440 S1-09 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("CSA A440 S1-09 *").Visible = True
                If oOverallPerformanceGroup.Questions("TAS 201-94 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 201-94 *").Visible = True
                If oOverallPerformanceGroup.Questions("TAS 202-94 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 202-94 *").Visible = True
                If oOverallPerformanceGroup.Questions("TAS 203-94 *") IsNot Nothing Then oOverallPerformanceGroup.Questions("TAS 203-94 *").Visible = True
                If oOverallPerformanceGroup.Questions("Test Report No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Test Report No. *").Visible = True
                If oOverallPerformanceGroup.Questions("Hallmark No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Hallmark No. *").Visible = True
                If oOverallPerformanceGroup.Questions("Florida Approval No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Florida Approval No. *").Visible = True
                If oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Texas Dept. of Insurance No. *").Visible = True
                If oOverallPerformanceGroup.Questions("Miami-Dade Approval No. *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Miami-Dade Approval No. *").Visible = True
                If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure *").Visible = True
                ' The starred Air Infiltration question is revealed without the override check.
                ' Its locked counterpart above needs the override, so a user without it can see
                ' the starred copy but not the calculated one.
                If oOverallPerformanceGroup.Questions("Air Infiltration *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Air Infiltration *").Visible = True
                ' The starred metric water-penetration and Canadian air questions follow the
                ' metric rule, as their locked counterparts do. This closes the manual-entry set.
                If blnIsMetric Then
                    If oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric) *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Water Penetration Resistance Pressure (metric) *").Visible = True
                    If oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration *") IsNot Nothing Then oOverallPerformanceGroup.Questions("Canadian Air Infiltration/Exfiltration *").Visible = True
                End If
            End If
        End If
    End Sub

#End Region

End Class
