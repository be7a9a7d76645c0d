' Rewrites the numeric values of the answers on a window's "Call Width" and "Call Height"
' dimensions, choosing each new value by the answer's backend name. For each recognized name it
' assigns a fixed value. When the table ID is 79 and the group string starts with one of the
' listed prefixes, it assigns a smaller width or a slightly larger height instead. After each
' answer is rewritten, the window is told through TrackDimensionChange only if that answer is the
' dimension's current answer and its value moved. Answers whose names are not listed keep their
' values.
Imports WeltaRia
Imports TormeVex
Partial Public Class WindowDimensionFiltering
    Inherits VSAPKLibrary

    ''' <summary>
    ''' strGroup is read only inside the iTableID = 79 branches, so for any other table it is never
    ''' touched. For table 79 it must not be Nothing, because StartsWith is called on it. The width
    ''' pass and the height pass run independently of each other.
    ''' </summary>
    Private Sub StandardSizeFilter_AdjustCallWidthHeight(ByVal sourcewindow As WeltaRia.AWindow, ByVal iTableID As Integer, ByVal strGroup As String)
        'we will use answer names to enforce the table
        Dim dimCallWidth As Dimension = sourcewindow.Dimensions("Call Width")
        ' If the width lookup yields Nothing, the whole width pass is skipped, but the height pass
        ' below still runs.
        If Not dimCallWidth Is Nothing Then
            For Each ansCallWidth As Answer In dimCallWidth.Answers
                ' The value is captured before the Select so the check after it compares against
                ' the value the answer held on entry, not against an earlier iteration.
                Dim fltOldValue As Single = ansCallWidth.FloatValue

                ' The full backend name picks the case, and every listed case writes a value on
                ' every path. A matching answer is therefore always overwritten, even when it
                ' already holds the target value.
                Select Case ansCallWidth.BackendName
                    Case "2-6 (Modular)30.25"
                        ' Each case uses the same shape. On a table 79 prefix match it sets the
                        ' override and leaves with Exit Select, skipping the default assignment
                        ' below. Otherwise it falls through to the default. For example, table 79
                        ' with group "OC-1A" gives 29.6875, table 79 with "OC-2" gives 30.25, and
                        ' table 80 with any group gives 30.25.
                        If iTableID = 79 Then
                            ' These are prefix tests, so a group such as "OC-12" also starts with
                            ' "OC-1" and receives the override.
                            If strGroup.StartsWith("OCS-1") OrElse strGroup.StartsWith("OC-1") OrElse _
                                strGroup.StartsWith("OPS-1") OrElse strGroup.StartsWith("OP-1") OrElse _
                                strGroup.StartsWith("OWS-1") OrElse strGroup.StartsWith("OW-1") OrElse _
                                strGroup.StartsWith("OFSC-1") Then
                                ' 0.5625 below the default of 30.25.
                                ansCallWidth.FloatValue = 29.6875
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 30.25
                    Case "3-0 (Modular)36.25"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OCS-1") OrElse strGroup.StartsWith("OC-1") OrElse _
                                strGroup.StartsWith("OPS-1") OrElse strGroup.StartsWith("OP-1") OrElse _
                                strGroup.StartsWith("OWS-1") OrElse strGroup.StartsWith("OW-1") OrElse _
                                strGroup.StartsWith("OFSC-1") Then
                                ' 1.5625 below the default of 36.25.
                                ansCallWidth.FloatValue = 34.6875
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 36.25

                    ' Only the plain "-2" prefixes are listed here, so a group like "OCS-2" does
                    ' not start with "OC-2" and keeps the default of 59.4375.
                    Case "4-11 (Modular)59.4375"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OC-2") OrElse _
                                strGroup.StartsWith("OP-2") OrElse _
                                strGroup.StartsWith("OW-2") OrElse _
                                strGroup.StartsWith("OFSC-2") Then
                                ' 0.6875 below the default of 59.4375.
                                ansCallWidth.FloatValue = 58.75
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 59.4375
                    Case "5-11 (Modular)71.4375"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OC-2") OrElse _
                               strGroup.StartsWith("OP-2") OrElse _
                               strGroup.StartsWith("OW-2") OrElse _
                               strGroup.StartsWith("OFSC-2") Then
                                ' Also 0.6875 below its default of 71.4375.
                                ansCallWidth.FloatValue = 70.75
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 71.4375
                    Case "7-5 (Modular)88.625"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OC-3") OrElse _
                            strGroup.StartsWith("OP-3") OrElse _
                            strGroup.StartsWith("OW-3") OrElse _
                            strGroup.StartsWith("OFSC-3") Then
                                ' 1.6875 below the default of 88.625, the same reduction used for
                                ' the next size.
                                ansCallWidth.FloatValue = 86.9375
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 88.625
                    Case "8-11 (Modular)106.625"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OC-3") OrElse _
                            strGroup.StartsWith("OP-3") OrElse _
                            strGroup.StartsWith("OW-3") OrElse _
                            strGroup.StartsWith("OFSC-3") Then
                                ' 104.9375 is 1.6875 below 106.625.
                                ansCallWidth.FloatValue = 104.9375
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 106.625

                    ' This name begins with the same text as the 30.25 case but is a separate
                    ' case, because the whole string, including its numeric tail, must match.
                    Case "2-6 (Modular)117.84375"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OCS-4") OrElse strGroup.StartsWith("OC-4") OrElse _
                                strGroup.StartsWith("OPS-4") OrElse strGroup.StartsWith("OP-4") OrElse _
                                strGroup.StartsWith("OWS-4") OrElse strGroup.StartsWith("OW-4") OrElse _
                                strGroup.StartsWith("OFSC-4") Then
                                ' 2.25 below the default of 117.84375. Only groups with "-4"
                                ' prefixes get it.
                                ansCallWidth.FloatValue = 115.59375
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 117.84375
                    Case "3-0 (Modular)141.84375"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OCS-4") OrElse strGroup.StartsWith("OC-4") OrElse _
                                strGroup.StartsWith("OPS-4") OrElse strGroup.StartsWith("OP-4") OrElse _
                                strGroup.StartsWith("OWS-4") OrElse strGroup.StartsWith("OW-4") OrElse _
                                strGroup.StartsWith("OFSC-4") Then
                                ' Also 2.25 below its default of 141.84375.
                                ansCallWidth.FloatValue = 139.59375
                                Exit Select
                            End If
                        End If
                        ansCallWidth.FloatValue = 141.84375
                End Select
                ' Reference identity decides, so only the dimension's current answer is tracked.
                ' Other answers are rewritten without notice.
                If dimCallWidth.CurrentAnswer Is ansCallWidth Then
                    ' Tracking fires only when SinglesAreEqual does not judge the entry value and
                    ' the new value equal. An answer that already held its target value is
                    ' therefore not reported.
                    If Not CommonConstants.SinglesAreEqual(fltOldValue, ansCallWidth.FloatValue) Then
                        sourcewindow.TrackDimensionChange(dimCallWidth, ansCallWidth)
                    End If
                End If
            Next
        End If
        ' The height pass mirrors the width pass: the same snapshot, select-and-exit pattern and
        ' tracking rule apply to "Call Height".
        Dim dimCallHeight As Dimension = sourcewindow.Dimensions("Call Height")
        If Not dimCallHeight Is Nothing Then
            For Each ansCallHeight As Answer In dimCallHeight.Answers
                Dim fltOldValue As Single = ansCallHeight.FloatValue

                Select Case ansCallHeight.BackendName
                    ' For table 79 the override list covers the "SL" groups and the "-1" through
                    ' "-4" sizes, including the "S" variants only for size 1. A matching group
                    ' gets 79.625, which is 0.125 above the default. For example, "OW-SL2" gets
                    ' 79.625 and "OCS-3" gets 79.5.
                    Case "6-6 (Modular)79.5"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OW-SL") OrElse _
                               strGroup.StartsWith("OP-SL") OrElse _
                               strGroup.StartsWith("OCS-1") OrElse strGroup.StartsWith("OC-1") OrElse _
                               strGroup.StartsWith("OPS-1") OrElse strGroup.StartsWith("OP-1") OrElse _
                               strGroup.StartsWith("OWS-1") OrElse strGroup.StartsWith("OW-1") OrElse _
                               strGroup.StartsWith("OFSC-1") OrElse _
                               strGroup.StartsWith("OC-2") OrElse _
                               strGroup.StartsWith("OP-2") OrElse _
                               strGroup.StartsWith("OW-2") OrElse _
                                strGroup.StartsWith("OFSC-2") OrElse _
                               strGroup.StartsWith("OC-3") OrElse _
                               strGroup.StartsWith("OP-3") OrElse _
                               strGroup.StartsWith("OW-3") OrElse _
                                strGroup.StartsWith("OFSC-3") OrElse _
                               strGroup.StartsWith("OC-4") OrElse _
                               strGroup.StartsWith("OP-4") OrElse _
                               strGroup.StartsWith("OW-4") OrElse _
                                strGroup.StartsWith("OFSC-4") Then
                                ansCallHeight.FloatValue = 79.625
                                Exit Select
                            End If
                        End If
                        ansCallHeight.FloatValue = 79.5
                    ' This uses the same prefix list as the case above, again adding 0.125: a
                    ' match gives 95.625 instead of 95.5.
                    Case "8-0 (Modular)95.5"
                        If iTableID = 79 Then
                            If strGroup.StartsWith("OW-SL") OrElse _
                                  strGroup.StartsWith("OP-SL") OrElse _
                                  strGroup.StartsWith("OCS-1") OrElse strGroup.StartsWith("OC-1") OrElse _
                                  strGroup.StartsWith("OPS-1") OrElse strGroup.StartsWith("OP-1") OrElse _
                                  strGroup.StartsWith("OWS-1") OrElse strGroup.StartsWith("OW-1") OrElse _
                                  strGroup.StartsWith("OFSC-1") OrElse _
                                  strGroup.StartsWith("OC-2") OrElse _
                                  strGroup.StartsWith("OP-2") OrElse _
                                  strGroup.StartsWith("OW-2") OrElse _
                                   strGroup.StartsWith("OFSC-2") OrElse _
                                  strGroup.StartsWith("OC-3") OrElse _
                                  strGroup.StartsWith("OP-3") OrElse _
                                  strGroup.StartsWith("OW-3") OrElse _
                                   strGroup.StartsWith("OFSC-3") OrElse _
                                  strGroup.StartsWith("OC-4") OrElse _
                                  strGroup.StartsWith("OP-4") OrElse _
                                  strGroup.StartsWith("OW-4") OrElse _
                                   strGroup.StartsWith("OFSC-4") Then
                                ansCallHeight.FloatValue = 95.625
                                Exit Select
                            End If
                        End If
                        ansCallHeight.FloatValue = 95.5
                End Select
                ' Only the current height answer is reported, and only when its value actually
                ' changed.
                If dimCallHeight.CurrentAnswer Is ansCallHeight Then
                    If Not CommonConstants.SinglesAreEqual(fltOldValue, ansCallHeight.FloatValue) Then
                        sourcewindow.TrackDimensionChange(dimCallHeight, ansCallHeight)
                    End If
                End If
            Next
        End If
    End Sub
End Class
