Imports System.IO
Imports System.Math
Imports WeltaRia
Imports ZALDETIA.DynamicTileLibrary
Imports TormeVex
Imports System.Collections.Generic
Imports System.Text
Imports ZALDETIA.BaseLibrary
Imports System.Runtime.CompilerServices
Imports ZALDETIA.Profiling
Imports ZALDETIA.DataAccess
Imports ZALDETIA.Interface.Global
Imports System.Security.Cryptography


Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

  Public Shared Function GetSteelMullInfoForAnchorPlateRecessedAtSill(ByVal oSMG As MullHelpers.SubMullGroup) As CSSharedFunctions.MilenixSteelMullInfoForAnchorPlateRecessedAtSill
    Dim oInfo As New CSSharedFunctions.MilenixSteelMullInfoForAnchorPlateRecessedAtSill

    ' If the group is Nothing or has no mulls, an empty info object is returned.
    If oSMG IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then

      'Step 1:  Only perform this check if all windows are a VistaLuxe 2.0 and Mull siding is 1 (parallel)

      Dim bVistaLuxe2_0ToCheckForRecess As Boolean = True

      For Each oW As AWindow In oSMG.WIDs
        ' A single window outside the series, or a complementary product, turns the check off for
        ' the whole group. If WIDs is empty, the flag stays True.
        If Not oW.SeriesName = "VistaLuxe Collection" OrElse CC_IsComplementaryProducts(oW) Then
          bVistaLuxe2_0ToCheckForRecess = False
        End If
      Next

      If bVistaLuxe2_0ToCheckForRecess Then

        'Step 2:  Find the top Y of the window configuration

        Dim fYTopOfConfig As Single = 0
        For Each oW As AWindow In oSMG.WIDs
          ' The first window seeds the value, and after that the smallest StartY is taken as the
          ' top of the configuration.
          If oW Is oSMG.WIDs(0) OrElse oW.StartY < fYTopOfConfig Then
            fYTopOfConfig = oW.StartY
          End If
        Next

        'Step 3: Determine how many mulls at the top of the configuration have steel stiffeners
        '        and have 2 windows in the mull at the top of the configuration with complementary sill operations

        Dim iParallelMullsWithSteelStiffenersAtTopOfConfig As Integer = 0
        Dim iParallelMullsWithSteelStiffenersAtTopOfConfigAndTwoWindows As Integer = 0

        For Each oM As Mull In oSMG.Mulls
          If oM.MullType <> MullTypes.None AndAlso _
              oM.MullOrientation = MullOrientations.Parallel AndAlso _
              CommonConstants.SinglesAreEqual(oM.StartY, fYTopOfConfig) AndAlso _
              oM.SelectedMullOption IsNot Nothing AndAlso _
              oM.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then

            iParallelMullsWithSteelStiffenersAtTopOfConfig += 1

            If oM.MullType = MullTypes.Generic Then
              iParallelMullsWithSteelStiffenersAtTopOfConfigAndTwoWindows += 1

              'Check to make sure that sill operations for windows are complementary
              Dim oSillOps As New WindowList
              For Each oW As AWindow In oM.LeftWindows
                ' Only the first window whose StartY matches the mull's StartY is taken on each
                ' side.
                If CommonConstants.SinglesAreEqual(oW.StartY, oM.StartY) Then
                  oSillOps.Add(oW)
                  Exit For
                End If
              Next
              For Each oW As AWindow In oM.RightWindows
                If CommonConstants.SinglesAreEqual(oW.StartY, oM.StartY) Then
                  oSillOps.Add(oW)
                  Exit For
                End If
              Next

              ' A count of 2 means a top-aligned window was found on both sides of the mull.
              If oSillOps.Count = 2 Then
                Dim iCountOfExtDoors As Integer = 0
                For Each oW As AWindow In oSillOps
                  Dim bIsDoor As Boolean = CC_IsExteriorDoor(oW)
                  Dim sSillOp As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True, "")
                  Dim sSideliteSillOp As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Sidelite Operation", True, "")
                  ' An inswing unit with a fixed direct-set sidelite is treated as outswing, so it
                  ' is not counted as an inswing door.
                  If sSillOp = "Inswing" And sSideliteSillOp = "Fixed - Direct Set" Then
                    'if get here door sidelite operation do not driven the sill operation use window Unite->Operation if value is inswing change it to outswing
                    sSillOp = "Outswing"
                  End If
                  Dim bIsDoorWithSill As Boolean = CC_IsWindowWithFloorSill(oW)
                  Dim bIsSingleOrDoubleVistaLuxe2_0InswingSill As Boolean = CC_IsVistaLuxe2_0InswingSill(oW)
                  Dim sMaterialType As String = GetQuestionCurrentBackEndValue(oW.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

                  ' When a floor sill is present, its answer replaces both the door sill material
                  ' and the operation. If it names neither Inswing nor Outswing, the earlier
                  ' operation is kept.
                  If bIsDoorWithSill Then
                    Dim sFloorSillMaterial As String = GetQuestionCurrentBackEndValue(oW.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
                    sMaterialType = sFloorSillMaterial
                    If sFloorSillMaterial.StartsWith("Match Aluminum") Then
                      sMaterialType = "Aluminum"
                    End If

                    If sFloorSillMaterial.Contains("Inswing") Then
                      sSillOp = "Inswing"
                    ElseIf sFloorSillMaterial.Contains("Outswing") Then
                      sSillOp = "Outswing"
                    End If
                  End If
                  If bIsDoor Or bIsDoorWithSill Then
                    If sSillOp = "Inswing" AndAlso sMaterialType.StartsWith("Aluminum") Then
                      If bIsSingleOrDoubleVistaLuxe2_0InswingSill Then
                        iCountOfExtDoors += 1
                      End If
                    End If
                  End If
                Next

                ' Both windows must be inswing aluminum doors with the inswing sill before the
                ' mull is recorded.
                If iCountOfExtDoors = 2 Then
                  'found a mull top of the configuration that has 2 windows, complementary sill operations
                  'and the exterior doors are inswing aluminum out swing
                  oInfo.MullsWithRecessOnSill.Add(oM)
                  ' Index 0 came from LeftWindows and index 1 from RightWindows, so each window
                  ' goes in the list for the side that touches the mull.
                  oInfo.WindowsWithRecessOnLeft.Add(oSillOps(1))
                  oInfo.WindowsWithRecessOnRight.Add(oSillOps(0))
                End If
              End If

            End If
          End If
        Next

        ' All or nothing: if any steel-stiffened top parallel mull is not Generic, or fails the
        ' two-door check, every list is cleared. With no such mulls, both counts are 0 and the
        ' lists stay empty.
        If Not (iParallelMullsWithSteelStiffenersAtTopOfConfig = iParallelMullsWithSteelStiffenersAtTopOfConfigAndTwoWindows And _
            iParallelMullsWithSteelStiffenersAtTopOfConfigAndTwoWindows = oInfo.MullsWithRecessOnSill.Count) Then
          'case 1251  if there is not at least one mull at top of the config with 2 windows and steel stiffeners the return
          '           empty list
          oInfo.MullsWithRecessOnSill.Clear()
          oInfo.WindowsWithRecessOnLeft.Clear()
          oInfo.WindowsWithRecessOnRight.Clear()
        End If

      End If
    End If

    Return oInfo
  End Function


  ''' <summary>
  ''' This function gets MD5 Checksum for specified list strings.
  ''' </summary>
  ''' <param name="StringsToHash">List of strings to hash.</param>
  ''' <returns>Checksum for the specified list strings.</returns>
  Public Shared Function GetMD5Checksum(ByVal StringsToHash As System.Collections.Generic.List(Of String)) As String
    Dim sbConglomerateString As New System.Text.StringBuilder(String.Empty)
    If StringsToHash IsNot Nothing Then
      ' This sorts the caller's list in place, so the same strings in any order give the same
      ' checksum.
      StringsToHash.Sort()
      For Each sString As String In StringsToHash
        If sbConglomerateString.Length > 0 Then
          ' "{}" is put between items only, so a list of "A" and "B" hashes "A{}B", and an empty
          ' list hashes the empty string.
          sbConglomerateString.Append("{}")
        End If
        sbConglomerateString.Append(sString)
      Next
    End If
    Return GetMD5Checksum(sbConglomerateString.ToString)
  End Function

  ''' <summary>
  ''' This function gets an MD5 checksum from the name and value of each instruction in the specified list.
  ''' </summary>
  ''' <param name="InstructionsToHash">The list whose instructions' names and values should be concatenated and hashed.</param>
  ''' <returns>An MD5 checksum of the concatenated instruction string.</returns>
  Public Shared Function GetMD5Checksum(ByVal InstructionsToHash As MultilevelBomInstructionList) As String

    Dim sConglomerateString As New StringBuilder(String.Empty)

    If InstructionsToHash IsNot Nothing Then

      ' The order of the joined text depends on this list's own Sort.
      InstructionsToHash.Sort()

      For Each oInstruction As MultilevelBomInstruction In InstructionsToHash
        If sConglomerateString.Length > 0 Then
          sConglomerateString.Append("{}")
        End If
        sConglomerateString.Append(oInstruction.Name)
        ' Each instruction is written as Name=Value, so two instructions give "A=1{}B=2".
        sConglomerateString.Append("=")
        sConglomerateString.Append(oInstruction.Value)
      Next
    End If
    Return GetMD5Checksum(sConglomerateString.ToString)
  End Function

  ''' <summary>
  ''' This function gets MD5 Checksum for specified string.
  ''' </summary>
  ''' <param name="StringToHash">A string to hash.</param>
  ''' <returns>Checksum for the specified string.</returns>
  Public Shared Function GetMD5Checksum(ByVal StringToHash As String) As String
    Dim md5 As MD5 = MD5.Create()
    ' ASCII encoding turns any non-ASCII character into "?" before hashing. A Nothing string
    ' throws here.
    Dim data As Byte() = md5.ComputeHash(Encoding.ASCII.GetBytes(StringToHash))
    Dim sb As New System.Text.StringBuilder()
    For i As Integer = 0 To data.Length - 1
      ' "x2" writes two lowercase hex digits per byte, so the 16-byte hash becomes a 32-character
      ' string.
      sb.Append(data(i).ToString("x2"))
    Next i
    Return sb.ToString()
  End Function


End Class
