' Each shared predicate here reports whether the unit being configured is one particular sub unit.
' It climbs from the given Window through its ParentWindow links to the outermost window and reads
' an answer stored against that root. When CC_IsFieldService reports True for the root, the answer
' to "For Which Sub Unit" under "Unit" is tested; otherwise the answer to "Sub Unit Type" is
' tested. Each function compares the whole string against one fixed label, and no two functions
' share a label, so for the same answers at most one predicate returns True. No state is kept
' between calls, and a Nothing window or any unmatched answer yields False.
#Region " Imports "
Option Strict Off

Imports System

#End Region

Partial Public Class CSSharedFunctions
   Inherits WeltaRia.VSAPKLibrary

   ''' <summary>
   ''' True when the root's selected sub unit is exactly "Right Center &amp; Right". The comparison
   ''' covers the whole string, so an answer of "Right Center" or "Right" does not match here and is
   ''' caught instead by CC_IsSURightCenter or CC_IsSURight.
   ''' </summary>
   Public Shared Function CC_IsSURightCenterandRight(ByVal oWindow As Window) As Boolean
      ' A Nothing argument skips every lookup and falls through to the final Return False, so
      ' callers can pass an unset window and get False back.
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         ' Moves up one level per pass until ParentWindow is Nothing. For a window two levels
         ' below the root the loop runs twice, and for a window that is already the root it does
         ' not run, so every lookup below targets the top of the chain.
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         ' This is read before the branch, so the lookup runs whichever path is taken; its value
         ' is compared only in the Else branch.
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         ' The field service decision is made on the root window, not on the window passed in. Any
         ' window under the same root therefore selects the same question for every predicate
         ' here.
         If CC_IsFieldService(oParent) = True Then
            ' In the field service case the answer comes from "For Which Sub Unit" rather than
            ' "Sub Unit Type". The trailing True argument is passed the same way in every lookup
            ' in this file.
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right Center & Right" Then
               Return (True)
            End If
         Else
            ' A Sub Unit Type of Nothing compares equal to an empty string under Visual Basic
            ' string equality, so a missing answer gives False rather than raising an error.
            If oSubUnitType = "Right Center & Right" Then
               Return (True)
            End If
         End If
      End If
      ' Reached when the window is Nothing or when the relevant answer differs from the label, so
      ' False covers both "no window" and "some other sub unit".
      Return (False)
   End Function
   ''' <summary>
   ''' Uses the same root lookup and branch, matching only "Top". An answer of "Top Glass Insert"
   ''' returns False here and True from CC_IsSUTopGlassInsert.
   ''' </summary>
   Public Shared Function CC_IsSUTop(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Top" Then
               Return (True)
            End If
         Else
            ' On this non field service path, "For Which Sub Unit" is never read, so its value
            ' cannot affect the result.
            If oSubUnitType = "Top" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches the full label "Top Glass Insert", so a plain "Top" answer does not satisfy this
   ''' check.
   ''' </summary>
   Public Shared Function CC_IsSUTopGlassInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Top Glass Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Top Glass Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' True only for the exact answer "Left". Longer labels that begin with Left, such as "Left
   ''' Center" or "Left w/ Balances", each belong to their own predicate below.
   ''' </summary>
   Public Shared Function CC_IsSULeft(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Left Glass Insert" from whichever question the root's field service status selects.
   ''' On a field service root, a "Sub Unit Type" of "Left Glass Insert" alone does not make this
   ''' True.
   ''' </summary>
   Public Shared Function CC_IsSULeftGlassInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left Glass Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left Glass Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Left Screen Insert". Glass and screen inserts on the same side are separate labels,
   ''' so this and CC_IsSULeftGlassInsert are never both True for one answer.
   ''' </summary>
   Public Shared Function CC_IsSULeftScreenInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left Screen Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left Screen Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Left w/ Balances" exactly, including the slash and spaces. "Left w/o Balances"
   ''' differs by the letter o and is tested by the next predicate.
   ''' </summary>
   Public Shared Function CC_IsSULeftwithBalances(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left w/ Balances" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left w/ Balances" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Left w/o Balances". Together with the previous predicate, a Left answer that
   ''' mentions balances is classified by its exact text, not by searching for a word within it.
   ''' </summary>
   Public Shared Function CC_IsSULeftwithoutBalances(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left w/o Balances" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left w/o Balances" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Left Center". An answer of "Center" alone does not qualify, because equality is
   ''' tested over the whole string rather than as a suffix.
   ''' </summary>
   Public Shared Function CC_IsSULeftCenter(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Left Center" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Left Center" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches only "Center", so "Left Center", "Right Center", "Center Glass Insert" and "Right
   ''' Center &amp; Right" all return False here.
   ''' </summary>
   Public Shared Function CC_IsSUCenter(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Center" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Center" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Center Glass Insert". Like the other insert checks, it reads "For Which Sub Unit" on
   ''' a field service root and "Sub Unit Type" otherwise.
   ''' </summary>
   Public Shared Function CC_IsSUCenterGlassInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Center Glass Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Center Glass Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Right Center". The combined answer "Right Center &amp; Right" is a distinct label
   ''' and yields False here.
   ''' </summary>
   Public Shared Function CC_IsSURightCenter(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right Center" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right Center" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches only "Right". For example, a non field service root whose Sub Unit Type is "Right
   ''' Screen Insert" gives False here and True from CC_IsSURightScreenInsert.
   ''' </summary>
   Public Shared Function CC_IsSURight(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Right Glass Insert". A Nothing window returns False before any question is read or
   ''' CC_IsFieldService is called.
   ''' </summary>
   Public Shared Function CC_IsSURightGlassInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right Glass Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right Glass Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Right Screen Insert" and is the right-side counterpart of CC_IsSULeftScreenInsert,
   ''' with the same root lookup and branch.
   ''' </summary>
   Public Shared Function CC_IsSURightScreenInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right Screen Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right Screen Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Right w/ Balances" exactly. It and CC_IsSURightwithoutBalances never both return
   ''' True for the same answer.
   ''' </summary>
   Public Shared Function CC_IsSURightwithBalances(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right w/ Balances" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right w/ Balances" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Right w/o Balances". On a field service root, this reads "For Which Sub Unit" even
   ''' when "Sub Unit Type" also holds "Right w/o Balances", so only the former decides the result.
   ''' </summary>
   Public Shared Function CC_IsSURightwithoutBalances(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Right w/o Balances" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Right w/o Balances" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches only "Bottom". The answers "Bottom Glass Insert" and "Bottom Screen Insert" are
   ''' handled by the two predicates that follow.
   ''' </summary>
   Public Shared Function CC_IsSUBottom(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Bottom" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Bottom" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Bottom Glass Insert". Passing a window deep in the chain gives the same result as
   ''' passing its root, because every lookup uses the root.
   ''' </summary>
   Public Shared Function CC_IsSUBottomGlassInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Bottom Glass Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Bottom Glass Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "Bottom Screen Insert" and is the last of the positional labels. The remaining
   ''' predicates test ordinal labels instead.
   ''' </summary>
   Public Shared Function CC_IsSUBottomScreenInsert(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "Bottom Screen Insert" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "Bottom Screen Insert" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches the answer "1st". The ordinal labels are compared as plain text, so a numeric answer
   ''' such as "1" does not match.
   ''' </summary>
   Public Shared Function CC_IsSU1st(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "1st" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "1st" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "2nd", the suffixed text form, with the same Nothing handling and field service
   ''' branch as the other predicates.
   ''' </summary>
   Public Shared Function CC_IsSU2nd(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "2nd" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "2nd" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "3rd". Each ordinal predicate tests exactly one position, so a root answering "3rd"
   ''' makes CC_IsSU1st, CC_IsSU2nd, CC_IsSU4th and CC_IsSU5th return False.
   ''' </summary>
   Public Shared Function CC_IsSU3rd(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "3rd" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "3rd" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "4th" through the same climb to the root and the same choice of question.
   ''' </summary>
   Public Shared Function CC_IsSU4th(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "4th" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "4th" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function
   ''' <summary>
   ''' Matches "5th". No label beyond "5th" is tested here, so an answer such as "6th" makes every
   ''' predicate in this file return False.
   ''' </summary>
   Public Shared Function CC_IsSU5th(ByVal oWindow As Window) As Boolean
      If Not oWindow Is Nothing Then
         Dim oParent As Window
         oParent = oWindow
         While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
         End While
         Dim oSubUnitType As String = GetQuestionCurrentBackEndValue(oParent, "Unit", "Sub Unit Type", True)
         If CC_IsFieldService(oParent) = True Then
            If GetQuestionCurrentBackEndValue(oParent, "Unit", "For Which Sub Unit", True) = "5th" Then
               Return (True)
            End If
         Else
            If oSubUnitType = "5th" Then
               Return (True)
            End If
         End If
      End If
      Return (False)
   End Function

End Class
