' Reports whether any mull of a given type appears in the window layout held by a VSACommon, by
' walking that layout to a fixed depth of three windows. Each root window in Common.Windows is
' checked on its top, bottom, left and right sides. For each side that has a mull, the first
' mull's type text is compared. On a miss, the windows listed on that same mull in the same
' direction are checked the same way, and then once more for their own mulls. The walk is depth
' first, in the order top, bottom, left, right at every level, and stops at the first match. The
' method uses no state of its own class; all input comes from its two arguments.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports WeltaRia.Enumerations
Imports System.Data.SqlClient
Imports ZALDETIA.DataLayer.DataInteraction

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Private Functions --- Shared"
    ''' <summary>
    ''' Returns True as soon as any checked mull's MullType text equals strCheckMullType. No line
    ''' ever assigns False, so a search that finds nothing falls off the end and returns the
    ''' implicit Boolean default, False. The comparison uses the VB string = operator on
    ''' MullType.ToString, so callers must pass the exact text form of the type. For example, if the
    ''' checked mulls read "A" and "B", then "B" gives True and "C" gives False; "b" also gives
    ''' False unless Option Compare Text is in effect.
    ''' </summary>
    Private Function CheckIfAnyMullsByType(ByVal Common As VSACommon, ByVal strCheckMullType As String) As Boolean
        ' aw holds each root window taken from Common.Windows. The mulls found directly on these
        ' windows are the first of the three levels compared.
        Dim aw As AWindow
        ' topaw holds second-level windows, taken from the window list of a root window's first
        ' mull. All four root-side branches reuse it, so the value left over after one branch
        ' means nothing to the next.
        Dim topaw As AWindow
        ' sidewaw holds third-level windows. Their mulls are compared, but their own window lists
        ' are never opened, and that is what caps the walk at three levels.
        Dim sidewaw As AWindow
        ' An empty Common.Windows skips the loop and yields False, while a Common or Windows of
        ' Nothing throws NullReferenceException on access. The nesting is fixed at three loops, so
        ' even windows that point back at one another cannot make the walk endless. A window
        ' reachable along two paths is simply checked twice.
        For Each aw In Common.Windows
            ' Every Count > 0 guard must come before the (0) index, because reading index 0 of an
            ' empty mull list would fail. Only index 0 is ever read on any side, so mulls after
            ' the first on a side are never compared and their windows are never followed.
            If aw.TopMulls.Count > 0 Then
                ' Checks the root's top side first. A match here ends the whole search before this
                ' root's other sides or any deeper windows are looked at.
                If strCheckMullType = aw.TopMulls(0).MullType.ToString Then
                    ' Assigning to the function name sets the return value, and Exit Function then
                    ' returns it at once, leaving every loop. The cost of a hit therefore depends
                    ' on how early it lies in the top, bottom, left, right order.
                    CheckIfAnyMullsByType = True
                    Exit Function
                Else
                    ' On a miss, the search descends into the windows attached to that same first
                    ' top mull, pairing TopMulls(0) with TopWindows. Every descent in this method
                    ' pairs a side's mull with the window list of the same direction.
                    For Each topaw In aw.TopMulls(0).TopWindows
                        ' At the second level, each topaw gets the same four-side check as a root
                        ' window, and each side that misses is followed by one more descent.
                        If topaw.TopMulls.Count > 0 Then
                            ' A match on topaw's top mull returns at once, so that mull's
                            ' TopWindows are only walked when its type text differs.
                            If strCheckMullType = topaw.TopMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' At the third level, the windows hanging off topaw's first top
                                ' mull each get four side comparisons and no further descent.
                                For Each sidewaw In topaw.TopMulls(0).TopWindows
                                    ' The four side checks on a third-level window are separate
                                    ' Ifs, so a missing or non-matching top mull does not stop the
                                    ' bottom, left and right checks that follow.
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' Bottom side of a third-level window. Like the other three
                                    ' checks, it compares only the first mull and never walks its
                                    ' BottomWindows.
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' Left side of a third-level window, compared the same way; a
                                    ' window whose mull lists are all empty passes through these
                                    ' checks without effect.
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' Right is the last of the four checks. If it also misses, the
                                    ' loop moves to the next sidewaw, and after the last one
                                    ' control reaches topaw's bottom side.
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' This is a separate If, not an Else of the top-side check, so topaw's
                        ' bottom side is examined whether or not it had a top mull. Only a match,
                        ' through Exit Function, keeps it from running.
                        If topaw.BottomMulls.Count > 0 Then
                            If strCheckMullType = topaw.BottomMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' The windows under a bottom mull come from BottomWindows,
                                ' mirroring the TopMulls(0)/TopWindows pairing used for the top
                                ' side.
                                For Each sidewaw In topaw.BottomMulls(0).BottomWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' Within this loop, each window under topaw's bottom mull has
                                    ' its own bottom mull compared, but that mull's windows are
                                    ' past the depth limit and are not visited.
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' topaw's left side has the same shape as its top and bottom sides:
                        ' compare the first left mull, then on a miss walk that mull's
                        ' LeftWindows.
                        If topaw.LeftMulls.Count > 0 Then
                            If strCheckMullType = topaw.LeftMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' Third-level windows reached through a left mull get exactly the
                                ' same four comparisons as those reached through a top or bottom
                                ' mull; direction matters only for choosing which window list to
                                ' open.
                                For Each sidewaw In topaw.LeftMulls(0).LeftWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Worked example: root W1 has TopMulls(0) of text "A", and that mull's
                        ' TopWindows holds W2. W2 has no top, bottom or left mulls, and its
                        ' RightMulls(0) reads "B". Searching for "B", the root top check misses on
                        ' "A" and the walk enters W2. W2's top, bottom and left guards find Count
                        ' 0, and this check finds "B" and returns True.
                        If topaw.RightMulls.Count > 0 Then
                            If strCheckMullType = topaw.RightMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' This is the last second-level direction for this topaw. After
                                ' this loop ends, the For Each moves on to the next window under
                                ' the root's top mull.
                                For Each sidewaw In topaw.RightMulls(0).RightWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' This is the final comparison of the whole top branch. When
                                    ' it misses on the last sidewaw of the last topaw, control
                                    ' leaves the top branch and reaches the root's bottom side.
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                    Next topaw
                End If
            End If
            ' The root's bottom side is an independent If, like the second-level sides. A root
            ' with no top mulls comes straight here, and one with top mulls arrives only after
            ' everything under them has missed.
            If aw.BottomMulls.Count > 0 Then
                If strCheckMullType = aw.BottomMulls(0).MullType.ToString Then
                    CheckIfAnyMullsByType = True
                    Exit Function
                Else
                    ' The bottom branch repeats the whole two-level walk of the top branch,
                    ' starting from the windows of the root's first bottom mull. There are 4 root
                    ' branches times 4 second-level blocks, giving 16 blocks and 64 third-level
                    ' checks. A change to the comparison or the depth has to be repeated in all of
                    ' them to keep the result consistent across directions.
                    For Each topaw In aw.BottomMulls(0).BottomWindows
                        ' These are second-level windows reached through a root bottom mull; their
                        ' top side is checked first, as in every other block.
                        If topaw.TopMulls.Count > 0 Then
                            If strCheckMullType = topaw.TopMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' Third-level windows under a top mull of a window that itself
                                ' sits below the root's bottom mull. The path's direction can
                                ' change at each level; here it goes bottom, then top.
                                For Each sidewaw In topaw.TopMulls(0).TopWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' topaw's bottom side inside the root bottom branch, still an independent
                        ' check that runs even when topaw has no top mull.
                        If topaw.BottomMulls.Count > 0 Then
                            If strCheckMullType = topaw.BottomMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' The path here is bottom then bottom, so these windows lie two
                                ' bottom-mull steps away from the root.
                                For Each sidewaw In topaw.BottomMulls(0).BottomWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' topaw's left side within the root bottom branch; the pattern is
                        ' unchanged, only the list pairing differs.
                        If topaw.LeftMulls.Count > 0 Then
                            If strCheckMullType = topaw.LeftMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' These windows are reached by going bottom, then left; only their
                                ' own four first mulls are compared.
                                For Each sidewaw In topaw.LeftMulls(0).LeftWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' topaw's right side, the last of its four, within the root bottom branch.
                        If topaw.RightMulls.Count > 0 Then
                            If strCheckMullType = topaw.RightMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' Bottom-then-right path. Once this loop and the For Each over
                                ' topaw finish, the root's left side is examined next.
                                For Each sidewaw In topaw.RightMulls(0).RightWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' This is the last check of the root bottom branch. A miss
                                    ' here on the final window leads to the left branch rather
                                    ' than to the next root.
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                    Next topaw
                End If
            End If
            ' The root's left side is examined regardless of the top and bottom outcomes, provided
            ' neither produced a match.
            If aw.LeftMulls.Count > 0 Then
                If strCheckMullType = aw.LeftMulls(0).MullType.ToString Then
                    CheckIfAnyMullsByType = True
                    Exit Function
                Else
                    ' The left branch walks the windows of the root's first left mull, reusing
                    ' topaw and sidewaw with the same two-level pattern as the top and bottom
                    ' branches.
                    For Each topaw In aw.LeftMulls(0).LeftWindows
                        If topaw.TopMulls.Count > 0 Then
                            If strCheckMullType = topaw.TopMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.TopMulls(0).TopWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Bottom side of a second-level window under the root's left mull.
                        If topaw.BottomMulls.Count > 0 Then
                            If strCheckMullType = topaw.BottomMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.BottomMulls(0).BottomWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Left-then-left path at the second level; a matching left mull returns
                        ' True before its LeftWindows are opened.
                        If topaw.LeftMulls.Count > 0 Then
                            If strCheckMullType = topaw.LeftMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.LeftMulls(0).LeftWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Right side of a second-level window in the root left branch, the last of
                        ' its four sides.
                        If topaw.RightMulls.Count > 0 Then
                            If strCheckMullType = topaw.RightMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.RightMulls(0).RightWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' This is the last comparison of the left branch. On a miss,
                                    ' control falls through to the root's right side.
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                    Next topaw
                End If
            End If
            ' The root's right side is the last branch. If it and everything beneath it miss, the
            ' loop moves to the next root window, and after the last root the function ends with
            ' False.
            If aw.RightMulls.Count > 0 Then
                If strCheckMullType = aw.RightMulls(0).MullType.ToString Then
                    CheckIfAnyMullsByType = True
                    Exit Function
                Else
                    ' The windows of the root's first right mull get the same two-level walk as
                    ' the other three root branches.
                    For Each topaw In aw.RightMulls(0).RightWindows
                        If topaw.TopMulls.Count > 0 Then
                            If strCheckMullType = topaw.TopMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.TopMulls(0).TopWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Bottom side of a second-level window under the root's right mull,
                        ' compared before its left and right sides.
                        If topaw.BottomMulls.Count > 0 Then
                            If strCheckMullType = topaw.BottomMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.BottomMulls(0).BottomWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Left side of a second-level window in the root right branch; its
                        ' LeftWindows are walked only on a miss.
                        If topaw.LeftMulls.Count > 0 Then
                            If strCheckMullType = topaw.LeftMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                For Each sidewaw In topaw.LeftMulls(0).LeftWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                        ' Right-then-right path, the final second-level block that runs for each
                        ' root window.
                        If topaw.RightMulls.Count > 0 Then
                            If strCheckMullType = topaw.RightMulls(0).MullType.ToString Then
                                CheckIfAnyMullsByType = True
                                Exit Function
                            Else
                                ' Windows reached through right mulls at both levels. Their four
                                ' first mulls are the last comparisons made for this aw.
                                For Each sidewaw In topaw.RightMulls(0).RightWindows
                                    If sidewaw.TopMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.TopMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.BottomMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.BottomMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    If sidewaw.LeftMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.LeftMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                    ' This is the very last comparison the method can make for a
                                    ' root. If it misses on every remaining window and root, no
                                    ' assignment has happened and the result stays False.
                                    If sidewaw.RightMulls.Count > 0 Then
                                        If strCheckMullType = sidewaw.RightMulls(0).MullType.ToString Then
                                            CheckIfAnyMullsByType = True
                                            Exit Function
                                        End If
                                    End If
                                Next sidewaw
                            End If
                        End If
                    Next topaw
                End If
            End If
        Next aw
    End Function
#End Region


End Class
