' Shared helpers for PK library code working on windows: question lookup, DXF folder choice,
' calling PK library routines, building logged PK exceptions, attribute lookups with defaults,
' locating glass panes, shape classification and property-bag access. GenerateStandardPKError is
' the common error path: each overload writes the exception to StatusLogging as it is created, so
' the RunPKLibraryRoutine overloads log a failure before they throw it. The glass helpers form a
' chain: FindGlassForSubUnit turns a subunit name into a GlassLocations value and passes it to
' GetGlassFromLocation, and UpdateSubUnitFromGlass then copies the chosen glass onto the subunit.
' The window, windowset and group property-bag overloads pass through to the Hashtable versions
' when a bag exists.
Option Explicit On
Option Strict On

Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.Unit
Imports WeltaRia.GlobalConstants.PKLibraryConstants
Imports WeltaRia.CommonProperty
Imports WeltaRia.WindowClassLibrary
Imports System.Reflection
Imports WeltaRia.PKLibrary.Window
Imports WeltaRia.Exceptions

Partial Public Class SharedLibrary
    Inherits WeltaRia.VSAPKLibrary

#Region " Public Routines (Constructor / Destructor)"

    Public Shared Function GetOperationQuestion(ByVal SourceWindow As AWindow) As Question

        ' Checks the group first and then the question inside it, so a window without the "Unit
        ' Type" group returns Nothing instead of failing on the nested lookup.
        If Not IsNothing(SourceWindow.QuestionGroups.Item("Unit Type")) AndAlso _
                Not IsNothing(SourceWindow.QuestionGroups.Item("Unit Type").Questions.Item("Operation / Venting")) Then
            Return SourceWindow.QuestionGroups.Item("Unit Type").Questions.Item("Operation / Venting")
        Else
            Return Nothing
        End If


    End Function

    Public Shared Function GetDXFPath(ByVal SourceDataAccess As Data.IDataAccess) As String

        ' Both conditions must hold: a negative PKVersion and a PKPath that is the test folder or
        ' lies inside it. For example, "C:\Test\Proj" matches the StartsWith test without regard
        ' to case, while "c:\testing" matches neither test and falls through to the configurator
        ' path.
        If SourceDataAccess.PKVersion < 0 AndAlso _
            (SourceDataAccess.PKPath.Equals("c:\test", StringComparison.InvariantCultureIgnoreCase) Or _
                    SourceDataAccess.PKPath.StartsWith("c:\test\", StringComparison.InvariantCultureIgnoreCase)) Then
            'If DebugMode is on and project is running from the test folder
            'Then use test DXF's
            Return "C:\Test\DXFs\"
        Else
            ' The trailing backslash is appended by hand because Path.Combine adds none. For
            ' example, ConfiguratorPath "D:\Cfg" gives "D:\Cfg\DXFs\", so callers can append a
            ' file name directly.
            Return System.IO.Path.Combine(SourceDataAccess.ConfiguratorPath, "DXFs") & "\"
        End If

    End Function

    ''' <summary>
    ''' Calls a routine in a PK library chosen by numeric ID; the name-based overload below does the
    ''' same with a richer error message.
    ''' </summary>
    Public Shared Sub RunPKLibraryRoutine(ByVal SourceLibrary As AVSALibrary, ByVal PKLibraryID As Integer, ByVal ClassName As String, _
        ByVal RoutineName As String, ByVal ParamArray RoutineParameters() As Object)

        If Not IsNothing(SourceLibrary) Then

            Try
                ' Any exception from the call is wrapped with the original as inner exception.
                ' Because GenerateStandardPKError logs on creation, the failure is recorded even
                ' if the caller later catches the rethrown error.
                SourceLibrary.RunPKLibraryClassFunction(PKLibraryID, ClassName, RoutineName, RoutineParameters)
            Catch ex As Exception
                Throw GenerateStandardPKError("Error during PK library routine call.", ex)
            End Try

        Else
            ' A missing library object is reported as a logged PK exception rather than allowed to
            ' fail as a null reference on the call.
            Throw GenerateStandardPKError("Library Object does not exists.  This is required to call a PK Library routine.")
        End If

    End Sub

    Public Shared Sub RunPKLibraryRoutine(ByVal SourceLibrary As AVSALibrary, ByVal PKLibraryName As String, ByVal ClassName As String, _
                ByVal RoutineName As String, ByVal ParamArray RoutineParameters() As Object)

        If Not IsNothing(SourceLibrary) Then

            Try
                SourceLibrary.RunPKLibraryClassFunction(PKLibraryName, ClassName, RoutineName, RoutineParameters)
            Catch ex As Exception
                ' The library, class and routine names are put into the message so the logged
                ' entry identifies which call failed.
                Throw GenerateStandardPKError("Error during PK library routine call." & vbCrLf & "PK Library Name: " & PKLibraryName & "; " & _
                        "Class Name: " & ClassName & ";  Routine Name: " & RoutineName, ex)
            End Try

        Else
            Throw GenerateStandardPKError("Library Object does not exists.  This is required to call a PK Library routine.")
        End If

    End Sub

    ''' <summary>
    ''' Prefixes every line of SourceText with IndentCount tab characters and rejoins the lines with
    ''' vbCrLf. For example, "a" &amp; vbCrLf &amp; "b" with IndentCount 2 becomes two tabs, "a",
    ''' vbCrLf, two tabs, "b". An IndentCount of zero or less adds no tabs.
    ''' </summary>
    Public Shared Function IndentTextBlock(ByVal SourceText As String, ByVal IndentCount As Integer) As String
        Dim myIndentedTextBlock As String = ""
        Dim lineCounter As Integer = 0
        ' Only vbCrLf separates lines, so a text using bare line feeds is treated as one line and
        ' indented only at its start. An empty SourceText splits into one empty line and yields
        ' just the tabs.
        Dim mySourceLines As String() = Split(SourceText, vbCrLf)

        For Each mySourceLine As String In mySourceLines
            lineCounter += 1

            '- Add the specificed number of default indents (each denoted by a tab character)
            Dim myIndentedLine As String = ""
            For myIndentCounter As Integer = 1 To IndentCount
                myIndentedLine &= vbTab
            Next

            '- Add the rest of the line
            myIndentedLine &= mySourceLine

            '- Add the line to the body of the new indended text block
            myIndentedTextBlock &= myIndentedLine

            ' The separator is added after every line except the last, so the result gains no
            ' trailing vbCrLf that the source did not already have.
            If lineCounter <> mySourceLines.Length Then
                myIndentedTextBlock &= vbCrLf
            End If
        Next

        Return myIndentedTextBlock
    End Function

    ''' <summary>
    ''' Every GenerateStandardPKError overload builds the exception and logs it but does not throw
    ''' it; the caller must throw the returned object.
    ''' </summary>
    Public Shared Function GenerateStandardPKError() As CustomPKException
        Dim myError As New CustomPKException
        StatusLogging.WriteSimpleErrorLogMessage(myError)

        Return myError
    End Function

    Public Shared Function GenerateStandardPKError(ByVal SourceMessage As String) As CustomPKException
        Dim myError As New CustomPKException(SourceMessage)
        StatusLogging.WriteSimpleErrorLogMessage(myError)

        Return myError
    End Function

    Public Shared Function GenerateStandardPKError(ByVal SourceMessage As String, ByVal SourceInnerException As Exception) As CustomPKException
        Dim myError As New CustomPKException(SourceMessage, SourceInnerException)
        StatusLogging.WriteSimpleErrorLogMessage(myError)

        Return myError
    End Function

    Public Shared Function GenerateStandardPKError(ByVal SourceMethod As MethodBase) As CustomPKException
        ' The method's name is wrapped in double quotes in the message, e.g. an error in Foo
        ' reads: PK Error Encountered - Error occured in "Foo".
        Return GenerateStandardPKError("PK Error Encountered - Error occured in """ & SourceMethod.Name & """")
    End Function

    Public Shared Function GenerateStandardPKError(ByVal SourceMethod As MethodBase, ByVal SourceInnerException As Exception) As CustomPKException
        Return GenerateStandardPKError("PK Error Encountered - Error occured in """ & SourceMethod.Name & """", SourceInnerException)
    End Function

#End Region

#Region "Attribute Lookup Helpers"

    ''' <summary>
    ''' Returns the attribute as a Single, or DefaultValue (-1 unless given) when the lookup is
    ''' empty or not numeric; both fallback paths log a warning that carries the group number and
    ''' the three attribute keys.
    ''' </summary>
    Public Shared Function GetAttrFloatValue(ByVal window As AWindow, ByVal GroupNo As Integer, ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, Optional DefaultValue As Single = -1) As Single
        Dim AttributeValue As String = window.LookupAttribute(GroupNo, Attr1, Attr2, Attr3)

        ' Len returns 0 for Nothing as well as for an empty string, so a lookup that returns
        ' Nothing takes the "could not get value" branch.
        If Len(AttributeValue) > 0 Then
            If IsNumeric(AttributeValue) Then
                Return CSng(AttributeValue)
            Else
                ' After this warning control falls out of both Ifs to the final Return
                ' DefaultValue; a non-numeric value is never partly converted.
                StatusLogging. _
                    WriteSimpleLogMessage("<GetAttrFloatValue>  Value returned from attribute lookup was not a numeric value.  " & _
                            "Using default value " & DefaultValue.ToString() & ".", _
                        StatusReportingHelpers.GenerateAttributeLookupReport(GroupNo, Attr1, Attr2, Attr3), StatusErrorLevels.Warning)

            End If
        Else
            StatusLogging. _
                WriteSimpleLogMessage("<GetAttrFloatValue>  Could not get value from attribute lookup.  Using default value of " & DefaultValue.ToString() & ".", _
                    StatusReportingHelpers.GenerateAttributeLookupReport(GroupNo, Attr1, Attr2, Attr3), StatusErrorLevels.Warning)
        End If

        Return DefaultValue
    End Function

    ''' <summary>
    ''' Same lookup as GetAttrFloatValue without a numeric check: any non-empty string is returned
    ''' as it is, and an empty or Nothing result logs a warning and returns DefaultValue.
    ''' </summary>
    Public Shared Function GetAttrStringValue(ByVal window As AWindow, ByVal GroupNo As Integer, ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, Optional DefaultValue As String = "") As String
        Dim AttributeValue As String = window.LookupAttribute(GroupNo, Attr1, Attr2, Attr3)

        If Len(AttributeValue) > 0 Then
            Return AttributeValue
        Else
            StatusLogging. _
                    WriteSimpleLogMessage("<GetAttrStringValue>  Could not get value from attribute lookup.  Using default value of " & DefaultValue.ToString() & ".", _
                        StatusReportingHelpers.GenerateAttributeLookupReport(GroupNo, Attr1, Attr2, Attr3), StatusErrorLevels.Warning)

            Return DefaultValue

        End If
    End Function

#End Region

#Region "Glass Management"

    ''' <summary>
    ''' Compares by reference (Is), so a different Glass object with equal values does not match.
    ''' When nothing matches, the loop runs to completion and GlassIndex ends at window.glass.Count,
    ''' one past the last valid index.
    ''' </summary>
    Public Shared Function GetGlassIndex(ByVal window As AWindow, ByVal SourceGlass As Glass) As Integer
        '- Cycle through all associated glass objects until a match is found.  Return the number of the match
        Dim GlassIndex As Integer
        For GlassIndex = 0 To window.glass.Count - 1
            If SourceGlass Is window.glass.Item(GlassIndex) Then
                Exit For
            End If
        Next

        Return GlassIndex
    End Function

    ''' <summary>
    ''' Classifies a pane by where its start coordinate falls among all panes of the window:
    ''' vertically for the stacked product types and horizontally for the others. Product types not
    ''' listed return Unknown, while listed types whose pane matches no handled slot keep
    ''' NotSpecified.
    ''' </summary>
    Public Shared Function GetStandardGlassLocation(ByVal window As AWindow, ByVal oGlass As Glass) As GlassLocations
        'Returns the Glass location enum for the glass/window
        'Made this function because we didn't want the sill location. The Sill location
        'is a location where the Tower/Sill is situated not where the glass is located.
        'In windows with top tower and sill there will be an additional center location
        Dim ReturnValue As GlassLocations = GlassLocations.NotSpecified
        ' These arrays hold Single values despite the dbl prefix. With no glass the bound is -1,
        ' which gives empty arrays; the loops below then do nothing and a listed product type
        ' returns NotSpecified.
        Dim dblXArray(window.glass.Count - 1) As Single
        Dim dblYArray(window.glass.Count - 1) As Single
        Dim index As Integer

        'Sort our X,Y locations of all glasses
        For index = 0 To window.glass.Count - 1
            dblXArray(index) = window.glass.Item(index).StartX
            dblYArray(index) = window.glass.Item(index).StartY
        Next
        ' X and Y are sorted separately, so an index here is a rank among coordinates, not the
        ' position of a particular pane in window.glass.
        If window.glass.Count > 1 Then
            Array.Sort(dblXArray)
            Array.Sort(dblYArray)
        End If

        '- Figure out glass location
        Select Case window.ProductType
            Case ProductTypes.FAD, ProductTypes.SAD
                ' Example: two panes with StartY 0 and 30 sort to [0, 30]; a pane at 30 matches
                ' index 1, which equals UBound, so it is Top. With a single pane index 0 is also
                ' UBound, and the first Case wins, giving Bottom.
                For index = 0 To UBound(dblYArray)
                    ' Coordinates are compared for exact equality. If two panes share a
                    ' coordinate, every matching index is visited and the last one that hits a
                    ' Case decides the result.
                    If oGlass.StartY = dblYArray(index) Then
                        Select Case index
                            Case 0 : ReturnValue = GlassLocations.Bottom
                            Case UBound(dblYArray) : ReturnValue = GlassLocations.Top
                        End Select
                    End If
                Next
            Case ProductTypes.FADCA
                ' Three fixed ranks for this type: 0 Bottom, 1 Center, 2 Top. Ranks above 2 map to
                ' nothing.
                For index = 0 To UBound(dblYArray)
                    If oGlass.StartY = dblYArray(index) Then
                        Select Case index
                            Case 0 : ReturnValue = GlassLocations.Bottom
                            Case 1 : ReturnValue = GlassLocations.Center
                            Case 2 : ReturnValue = GlassLocations.Top
                        End Select
                    End If
                Next
            Case ProductTypes.FAXO, ProductTypes.FAXI, ProductTypes.SAF, ProductTypes.SASH, _
                ProductTypes.FIXED, ProductTypes.BAY, ProductTypes.PWE, _
                ProductTypes.IWE
                ' Only the outermost ranks are named here: the lowest X is Left and the highest is
                ' Right; a pane in between keeps NotSpecified.
                For index = 0 To UBound(dblXArray)
                    If oGlass.StartX = dblXArray(index) Then
                        Select Case index
                            Case 0 : ReturnValue = GlassLocations.Left
                            Case UBound(dblXArray) : ReturnValue = GlassLocations.Right
                        End Select
                    End If
                Next
            Case ProductTypes.STATIONARY_PROJECTING, ProductTypes.RFIXED, ProductTypes.Transom, _
                ProductTypes.PSASH, ProductTypes.SWING_DOOR
                ' Fixed ranks 0, 1 and 2 give Left, Center and Right; a fourth or later pane maps
                ' to nothing.
                For index = 0 To UBound(dblXArray)
                    If oGlass.StartX = dblXArray(index) Then
                        Select Case index
                            Case 0 : ReturnValue = GlassLocations.Left
                            Case 1 : ReturnValue = GlassLocations.Center
                            Case 2 : ReturnValue = GlassLocations.Right
                        End Select
                    End If
                Next
            Case ProductTypes.UniversalWindow, ProductTypes.UniversalDoublehung, _
                 ProductTypes.UniversalTilt, ProductTypes.UniversalSliding, _
                 ProductTypes.UniversalVentingPatio
                ' Up to four horizontal slots: Left, LeftCenter, RightCenter, Right, by rank of
                ' StartX.
                For index = 0 To UBound(dblXArray)
                    If oGlass.StartX = dblXArray(index) Then
                        Select Case index
                            Case 0 : ReturnValue = GlassLocations.Left
                            Case 1 : ReturnValue = GlassLocations.LeftCenter
                            Case 2 : ReturnValue = GlassLocations.RightCenter
                            Case 3 : ReturnValue = GlassLocations.Right
                        End Select
                    End If
                Next
            Case Else
                ReturnValue = GlassLocations.Unknown
        End Select
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Reverse of GetStandardGlassLocation: sorts the panes by position and picks the one at the
    ''' requested slot. It returns Nothing, with a logged warning, when the pane count or location
    ''' does not fit the product type.
    ''' </summary>
    Public Shared Function GetGlassFromLocation(ByVal window As AWindow, ByVal TargetLocation As GlassLocations) As Glass
        Dim dblXArray(window.glass.Count - 1) As Single
        Dim GlassArray(window.glass.Count - 1) As Glass

        ' The arrays above were declared with bound -1 (empty) for zero glass, so returning here
        ' also means the warning below is not logged for a window without glass.
        If window.glass.Count = 0 Then
            Return Nothing
        End If

        Select Case window.ProductType
            ' These types are stacked vertically, so StartY is the sort key; every other type is
            ' keyed by StartX, although the array is named for X.
            Case ProductTypes.FAD, ProductTypes.SAD, ProductTypes.FADCA
                For index As Integer = 0 To window.glass.Count - 1
                    GlassArray(index) = CType(window.glass.Item(index), Glass)
                    dblXArray(index) = CType(GlassArray(index), Glass).StartY
                Next
            Case Else
                For index As Integer = 0 To window.glass.Count - 1
                    GlassArray(index) = CType(window.glass.Item(index), Glass)
                    dblXArray(index) = CType(GlassArray(index), Glass).StartX
                Next
        End Select

        ' Sorting keys and items together keeps each Glass next to its coordinate, so GlassArray
        ' ends up ordered from lowest to highest position.
        Array.Sort(dblXArray, GlassArray)

        Dim oSearchedGlass As Glass = Nothing

        Select Case window.ProductType
            Case ProductTypes.FAD, ProductTypes.SAD
                ' The exact pane count must match: a two-pane door with three panes yields Nothing
                ' for every location.
                If GlassArray.Length = 2 Then
                    Select Case TargetLocation
                        Case GlassLocations.Top
                            oSearchedGlass = GlassArray(1)
                        Case GlassLocations.Bottom
                            oSearchedGlass = GlassArray(0)
                    End Select
                End If
            Case ProductTypes.FADCA
                If GlassArray.Length = 3 Then
                    Select Case TargetLocation
                        Case GlassLocations.Top
                            oSearchedGlass = GlassArray(2)
                        Case GlassLocations.Center
                            oSearchedGlass = GlassArray(1)
                        Case GlassLocations.Bottom
                            oSearchedGlass = GlassArray(0)
                    End Select
                End If
            Case ProductTypes.FIXED, ProductTypes.FAXO, ProductTypes.FAXI, ProductTypes.SASH, ProductTypes.SAF, _
                ProductTypes.BAY, ProductTypes.AWNING_ALTERNATE, ProductTypes.SlidingDoor, ProductTypes.SASHCA
                If GlassArray.Length = 2 Then
                    Select Case TargetLocation
                        Case GlassLocations.Left
                            oSearchedGlass = GlassArray(0)
                        Case GlassLocations.Right
                            oSearchedGlass = GlassArray(1)
                    End Select
                End If
            Case ProductTypes.POST_BEAM, ProductTypes.STATIONARY_PROJECTING, ProductTypes.RFIXED, _
                ProductTypes.Transom, ProductTypes.PSASH, ProductTypes.BOW_BOX, ProductTypes.SWING_DOOR
                If GlassArray.Length = 3 Then
                    Select Case TargetLocation
                        Case GlassLocations.Left
                            oSearchedGlass = GlassArray(0)
                        Case GlassLocations.Center
                            oSearchedGlass = GlassArray(1)
                        Case GlassLocations.Right
                            oSearchedGlass = GlassArray(2)
                    End Select
                End If
            ' The round and arched types have no branch body, so every request for them ends with
            ' Nothing and the warning below.
            Case ProductTypes.HALF_ROUND, ProductTypes.QUARTER_ROUND, ProductTypes.QUARTER_ROUND_F2F, _
                ProductTypes.GothicRoundHead, ProductTypes.GothicRoundHead_Reversed, _
                ProductTypes.GothicSash, ProductTypes.GothicSash_Reversed, _
                ProductTypes.SemicircleHead, ProductTypes.RoundTop, ProductTypes.RoundTop_F2F, _
                ProductTypes.UniversalRound
            Case ProductTypes.UniversalWindow, ProductTypes.UniversalDoublehung, _
                ProductTypes.UniversalTilt, ProductTypes.UniversalSliding, _
                ProductTypes.UniversalVentingPatio, ProductTypes.UniversalPatio, ProductTypes.RAWSashDoor
                If GlassArray.Length = 4 Then
                    Select Case TargetLocation
                        Case GlassLocations.Left
                            oSearchedGlass = GlassArray(0)
                        Case GlassLocations.LeftCenter
                            oSearchedGlass = GlassArray(1)
                        Case GlassLocations.RightCenter
                            oSearchedGlass = GlassArray(2)
                        Case GlassLocations.Right
                            oSearchedGlass = GlassArray(3)
                    End Select
                End If
        End Select

        ' Covers every failure path above: wrong pane count, a location not valid for the type, or
        ' a type with no mapping.
        If IsNothing(oSearchedGlass) Then
            StatusLogging.WriteSimpleLogMessage("Could not find glass object at specified location for specified window.", _
                StatusReportingHelpers.GenerateTextBlockFromStandardAttributes(New StatusReportingHelpers.StandardTextAttribute("Window", window.ShortDescription), New StatusReportingHelpers.StandardTextAttribute("Location", TargetLocation.ToString)), StatusErrorLevels.Warning)
        End If

        Return oSearchedGlass

    End Function

  ''' <summary>
  ''' Returns Nothing when either argument is Nothing or the subunit is not of the Glass type;
  ''' otherwise it picks a pane by the subunit's name.
  ''' </summary>
  Public Shared Function FindGlassForSubUnit(ByVal SourceSubUnit As AWindow, ByVal SourceWindow As AWindow) As Glass
    Dim myGlass As Glass = Nothing
    '- Verify we have at least a valid subunit
    If Not IsNothing(SourceSubUnit) AndAlso Not IsNothing(SourceWindow) Then
      Select Case SourceSubUnit.SubUnitType
        Case SubUnitTypes.Glass
          '- There will be a different filling method
          '- based on the specific name of the subunit (and supply location of the main window

          '- If the subunit does not conform to a standard naming convention
          '- we will just assign the first glass of the window as a default
          Select Case SourceSubUnit.SubUnitName
            ' Each recognised name maps to one GlassLocations value, and GetGlassFromLocation
            ' decides whether that slot exists for the window's product type, so it may still
            ' return Nothing.
            Case "Left Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.Left)
            Case "Right Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.Right)
            Case "Left Center Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.LeftCenter)
            Case "Right Center Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.RightCenter)
            Case "Center Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.Center)
            Case "Upper Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.Top)
            Case "Lower Glass"
              myGlass = GetGlassFromLocation(SourceWindow, GlassLocations.Bottom)
            Case Else

              '- Default the first glass of the window to the subunit
              If SourceWindow.glass.Count > 0 Then
                ' A name outside the list gets the first pane in collection order, not by
                ' position; a window without glass leaves the result Nothing.
                myGlass = SourceWindow.glass.Item(0)
              End If
          End Select
      End Select
    End If
    Return myGlass
  End Function

  ''' <summary>
  ''' Makes a Glass-type subunit represent a single pane: its glass collection, its glass width and
  ''' height and its start point are taken from SourceGlass. Other subunit types and Nothing
  ''' arguments are left untouched.
  ''' </summary>
  Public Shared Sub UpdateSubUnitFromGlass(ByVal SourceSubUnit As AWindow, ByVal SourceGlass As Glass)
    '- Verify we have a valid subunit and glass object
    If Not IsNothing(SourceSubUnit) AndAlso Not IsNothing(SourceGlass) Then
      Select Case SourceSubUnit.SubUnitType

        Case SubUnitTypes.Glass
          '- Set the glass collection of the subunit to only contain the new glass
          SourceSubUnit.glass.Clear()
          SourceSubUnit.glass.Add(SourceGlass)

          '- Set the dimensions of the subunit to the dimensions of the glass
          Dim myGlassWidth As Dimension = SourceSubUnit.Dimensions.Item("Glass Width")
          Dim myGlassHeight As Dimension = SourceSubUnit.Dimensions.Item("Glass Height")
          ' Each dimension is written only when the subunit defines it, so a subunit lacking
          ' "Glass Width" or "Glass Height" still gets the glass and the position.
          If Not IsNothing(myGlassWidth) Then
            myGlassWidth.Value = SourceGlass.Width
          End If
          If Not IsNothing(myGlassHeight) Then
            myGlassHeight.Value = SourceGlass.Height
          End If

          '- Set the locations of the subunit the starting locations of glass
          SourceSubUnit.StartX = SourceGlass.StartX
          SourceSubUnit.StartY = SourceGlass.StartY
      End Select
    End If
  End Sub

#End Region

#Region " Window Layout based checks"

    ''' <summary>
    ''' Groups the detailed window shapes into three broad families; any shape not listed, including
    ''' ones added to WindowTypes later, maps to Unknown.
    ''' </summary>
    Public Shared Function GetGeneralShape(ByVal SourceShape As WeltaRia.WindowTypes) As WeltaRia.PKLibrary.GeneralShapeTypes
        Select Case SourceShape
            Case WindowTypes.RECTANGLE
                Return GeneralShapeTypes.Rectangle
            Case WindowTypes.UTRIANGLE, WindowTypes.DTRIANGLE, WindowTypes.EQUAL_TRAPEZOID, WindowTypes.UEQUAL_TRAPEZOID, _
                    WindowTypes.RIGHT_TRAPEZOID, WindowTypes.DRIGHT_TRAPEZOID, WindowTypes.LARGE_PENTAGON, WindowTypes.OB_TRAPEZOID, _
                    WindowTypes.UOB_TRAPEZOID, WindowTypes.EXOT_TRAPEZOID, WindowTypes.UEXOT_TRAPEZOID
                Return GeneralShapeTypes.Trapezoid
            Case WindowTypes.Sector, WindowTypes.QUARTERROUND, WindowTypes.HALFROUND, WindowTypes.SEMICIRCLEHEAD, WindowTypes.GOTHICROUNDHEAD, _
                    WindowTypes.SEMICIRCLEHEAD_REVERSED, WindowTypes.GOTHICROUNDHEAD_REVERSED, WindowTypes.SEMICIRCLEFANLTR, WindowTypes.QUARTERROUNDF2F, _
                    WindowTypes.GOTHICSASH, WindowTypes.GOTHICSASH_REVERSED, WindowTypes.ROUND, WindowTypes.GOTHICSASH_DOME, _
                    WindowTypes.GOTHICSASH_DOME_REVERSED, WindowTypes.SEMICIRCLEFANRTL, WindowTypes.HORSESHOE, WindowTypes.HORSESHOE_REVERSED
                Return GeneralShapeTypes.Arch
            Case Else
                Return GeneralShapeTypes.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Both overloads below only pick the shape from the window or windowset and delegate to the
    ''' WindowTypes version, so the mapping lives in one place.
    ''' </summary>
    Public Shared Function GetGeneralShape(ByVal SourceWindow As AWindow) As GeneralShapeTypes

        Return GetGeneralShape(SourceWindow.WindowType)
    End Function

    Public Shared Function GetGeneralShape(ByVal SourceWindowset As AWindowset) As GeneralShapeTypes

        Return GetGeneralShape(SourceWindowset.Shape)
    End Function

#End Region

#Region " Property Bag"

    ''' <summary>
    ''' Upserts: an existing key has its value replaced, a new key is added, so repeated calls with
    ''' the same key never raise a duplicate-key error.
    ''' </summary>
    Public Shared Sub SetPropertyBagItem(ByVal SourcePropertyBag As Hashtable, ByVal ItemKey As Object, ByVal ItemValue As Object)
        SourcePropertyBag.ContainsKey(ItemKey)

        '- If the item already exists, simply replace it; otherwise add a new key/value pair
        If SourcePropertyBag.ContainsKey(ItemKey) Then
            SourcePropertyBag.Item(ItemKey) = ItemValue
        Else
            SourcePropertyBag.Add(ItemKey, ItemValue)
        End If
    End Sub

    ''' <summary>
    ''' If the window has no property bag, the value is silently dropped; no bag is created.
    ''' </summary>
    Public Shared Sub SetPropertyBagItem(ByVal SourceWindow As AWindow, ByVal ItemKey As Object, ByVal ItemValue As Object)
        If Not IsNothing(SourceWindow.PropertyBag) Then
            SetPropertyBagItem(SourceWindow.PropertyBag, ItemKey, ItemValue)
        End If
    End Sub

    Public Shared Sub SetPropertyBagItem(ByVal SourceWindowset As AWindowset, ByVal ItemKey As Object, ByVal ItemValue As Object)
        If Not IsNothing(SourceWindowset.PropertyBag) Then
            SetPropertyBagItem(SourceWindowset.PropertyBag, ItemKey, ItemValue)
        End If
    End Sub

    Public Shared Sub SetPropertyBagItem(ByVal SourceWindowGroup As AWindowGroup, ByVal ItemKey As Object, ByVal ItemValue As Object)
        If Not IsNothing(SourceWindowGroup.PropertyBag) Then
            SetPropertyBagItem(SourceWindowGroup.PropertyBag, ItemKey, ItemValue)
        End If
    End Sub

    ''' <summary>
    ''' A Hashtable indexer returns Nothing for a missing key, so callers cannot tell a missing key
    ''' from a key stored with the value Nothing.
    ''' </summary>
    Public Shared Function GetPropertyBagItem(ByVal SourcePropertyBag As Hashtable, ByVal ItemKey As Object) As Object
        Dim myItemValue As Object = SourcePropertyBag.Item(ItemKey)
        If Not IsNothing(myItemValue) Then
            Return myItemValue
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A window without a property bag reads as Nothing for every key, the same as a missing key.
    ''' </summary>
    Public Shared Function GetPropertyBagItem(ByVal SourceWindow As AWindow, ByVal ItemKey As Object) As Object

        If Not IsNothing(SourceWindow.PropertyBag) Then
            Return GetPropertyBagItem(SourceWindow.PropertyBag, ItemKey)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetPropertyBagItem(ByVal SourceWindowset As AWindowset, ByVal ItemKey As Object) As Object

        If Not IsNothing(SourceWindowset.PropertyBag) Then
            Return GetPropertyBagItem(SourceWindowset.PropertyBag, ItemKey)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Yields True only for a stored Boolean True. A missing key or a value of any other type
    ''' reaches Return Nothing, which becomes False for a Boolean return.
    ''' </summary>
    Public Shared Function GetPropertyBagFlag(ByVal SourcePropertyBag As Hashtable, ByVal ItemKey As Object) As Boolean
        Dim myItemValue As Object = GetPropertyBagItem(SourcePropertyBag, ItemKey)
        If Not IsNothing(myItemValue) AndAlso myItemValue.GetType Is GetType(Boolean) Then
            Return CBool(myItemValue)
        Else
            Return Nothing
        End If
    End Function

#End Region


End Class
