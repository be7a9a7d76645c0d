' Static helpers for the window model. They store and read custom properties in property bags
' under keys built from an object's ID, walk nested windows, windowsets and groups, build standard
' windows, windowsets and dimensions, and name, start and stop performance counters. They also
' pack strings into length-prefixed gzip Base64 text and back, spread field lists over three
' lookup columns, and test whether ADP syncing is on. The nested QnAHelpers class matches a
' measured size to a call-size question's answers and copies answers between windows.
' GenerateWindowsetFromWindow builds on GenerateStandardWindowFromSubUnit and GenerateDimension,
' and DecompressString expects the exact layout CompressString writes.
Option Explicit On
Option Strict On

Imports System.IO

Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.WindowClassLibrary
Imports WeltaRia.Data
Imports WeltaRia.DA.Enums

Partial Public Class SharedLibrary
  Inherits WeltaRia.VSAPKLibrary

#Region "Custom Proeprty Access"

  ''' <summary>
  ''' Returns False when the window has no property bag; otherwise the bag overload decides. A
  ''' Nothing window raises NullReferenceException when its PropertyBag is read.
  ''' </summary>
  Public Shared Function GetPropertyBagFlag(ByVal SourceWindow As WeltaRia.AWindow, ByVal ItemKey As Object) As Boolean
    If Not IsNothing(SourceWindow.PropertyBag) Then
      Return SharedLibrary.GetPropertyBagFlag(SourceWindow.PropertyBag, ItemKey)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Same rule as the window overload: a missing bag yields False, and otherwise the bag overload
  ''' is used.
  ''' </summary>
  Public Shared Function GetPropertyBagFlag(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal ItemKey As Object) As Boolean
    If Not IsNothing(SourceWindowset.PropertyBag) Then
      Return SharedLibrary.GetPropertyBagFlag(SourceWindowset.PropertyBag, ItemKey)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Every custom property key is the owner's ID text followed by "CustomProperty" and the name.
  ''' For example, an ID rendering as "42" and the name "Colour" give "42CustomPropertyColour", so
  ''' equal names on different objects never share a key. The getter and setter overloads for all
  ''' five owner types build the key this same way.
  ''' </summary>
  Public Shared Function GetCustomProperty(ByVal SourceWindow As WeltaRia.AWindow, _
                                           ByVal PropertyName As String) As Object
    Return SharedLibrary.GetPropertyBagItem(SourceWindow.PropertyBag, _
                                            SourceWindow.ID.ToString & "CustomProperty" & PropertyName)
  End Function
  Public Shared Function GetCustomProperty(ByVal SourceWindowset As WeltaRia.AWindowset, _
                                           ByVal PropertyName As String) As Object
    Return SharedLibrary.GetPropertyBagItem(SourceWindowset.PropertyBag, _
                                            SourceWindowset.ID.ToString & "CustomProperty" & PropertyName)
  End Function
  Public Shared Function GetCustomProperty(ByVal SourceWindowGroup As WeltaRia.AWindowGroup, _
                                           ByVal PropertyName As String) As Object
    Return SharedLibrary.GetPropertyBagItem(SourceWindowGroup.PropertyBag, _
                                            SourceWindowGroup.ID.ToString & "CustomProperty" & PropertyName)
  End Function
  Public Shared Function GetCustomProperty(ByVal SourceGrilleApp As WeltaRia.AGrilleApp, ByVal PropertyName As String) As Object
    Return SharedLibrary.GetPropertyBagItem(SourceGrilleApp.PropertyBag, _
                                            SourceGrilleApp.ID.ToString & "CustomProperty" & PropertyName)
  End Function
  Public Shared Function GetCustomProperty(ByVal SourceGrillePattern As WeltaRia.AGrillePattern, ByVal PropertyName As String) As Object
    Return SharedLibrary.GetPropertyBagItem(SourceGrillePattern.PropertyBag, SourceGrillePattern.ID.ToString & "CustomProperty" & PropertyName)
  End Function
  ''' <summary>
  ''' The window, windowset and group setters pass the owner object itself to SetPropertyBagItem,
  ''' while the grille app and grille pattern setters pass the owner's PropertyBag. The key is the
  ''' same either way, so GetCustomProperty finds what was stored.
  ''' </summary>
  Public Shared Sub SetCustomProperty(ByVal SourceWindow As WeltaRia.AWindow, _
                                      ByVal PropertyName As String, _
                                      ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceWindow, SourceWindow.ID.ToString & "CustomProperty" & PropertyName, PropertyValue)
  End Sub
  Public Shared Sub SetCustomProperty(ByVal SourceWindowset As WeltaRia.AWindowset, _
                                      ByVal PropertyName As String, _
                                      ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceWindowset, SourceWindowset.ID.ToString & "CustomProperty" & PropertyName, PropertyValue)
  End Sub
  Public Shared Sub SetCustomProperty(ByVal SourceWindowGroup As WeltaRia.AWindowGroup, _
                                      ByVal PropertyName As String, _
                                      ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceWindowGroup, SourceWindowGroup.ID.ToString & "CustomProperty" & PropertyName, PropertyValue)
  End Sub
  Public Shared Sub SetCustomProperty(ByVal SourceGrilleApp As WeltaRia.AGrilleApp, ByVal PropertyName As String, ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceGrilleApp.PropertyBag, _
                                        SourceGrilleApp.ID.ToString() & "CustomProperty" & PropertyName, _
                                        PropertyValue)
  End Sub

  Public Shared Sub SetCustomProperty(ByVal SourceGrillePattern As WeltaRia.AGrillePattern, ByVal PropertyName As String, ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceGrillePattern.PropertyBag, _
                                        SourceGrillePattern.ID.ToString() & "CustomProperty" & PropertyName, _
                                        PropertyValue)
  End Sub


  ''' <summary>
  ''' Builds the same key and makes the same call as SetCustomProperty for a window.
  ''' </summary>
  Public Shared Sub SetCustomWindowProperty(ByVal SourceWindow As WeltaRia.AWindow, ByVal PropertyName As String, ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceWindow, SourceWindow.ID.ToString & "CustomProperty" & PropertyName, PropertyValue)

  End Sub

  Public Shared Sub SetCustomGrillePatternProperty(ByVal SourceGrillePattern As WeltaRia.AGrillePattern, ByVal PropertyName As String, ByVal PropertyValue As Object)
    SharedLibrary.SetPropertyBagItem(SourceGrillePattern.PropertyBag, SourceGrillePattern.ID.ToString() & "CustomProperty" & PropertyName, PropertyValue)
  End Sub

  ''' <summary>
  ''' Reads the bag through its indexer directly instead of through GetPropertyBagItem. It returns
  ''' Nothing both when the window has no bag and when nothing is stored under the key.
  ''' </summary>
  Public Shared Function GetCustomWindowProperty(ByVal SourceWindow As WeltaRia.AWindow, ByVal PropertyName As String) As Object
    If Not IsNothing(SourceWindow.PropertyBag) Then
      Dim oItem As Object = SourceWindow.PropertyBag(SourceWindow.ID.ToString() & "CustomProperty" & PropertyName)
      If Not IsNothing(oItem) Then
        Return oItem
      End If
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Reads the grille pattern's bag the same way as GetCustomWindowProperty and returns Nothing
  ''' when the bag or the item is missing.
  ''' </summary>
  Public Shared Function GetCustomGrillePatternProperty(ByVal SourceGrillePattern As WeltaRia.AGrillePattern, ByVal PropertyName As String) As Object
    If Not IsNothing(SourceGrillePattern.PropertyBag) Then
      Dim oItem As Object = SourceGrillePattern.PropertyBag(SourceGrillePattern.ID.ToString() & "CustomProperty" & PropertyName)
      If Not IsNothing(oItem) Then
        Return oItem
      End If
    End If
    Return Nothing

  End Function

#End Region

#Region "Unit Object Access"

  ''' <summary>
  ''' Walks the tree depth first, parent before children. The start window is included whenever its
  ''' type matches, so a leaf of the target type returns a list holding only itself. Each entry in
  ''' SubUnits must be an AWindow, because the For Each variable casts it.
  ''' </summary>
  Public Shared Function GetAllSubUnits(ByVal SourceWindow As WeltaRia.AWindow, ByVal TargetType As WeltaRia.SubUnitTypes) As WeltaRia.SubUnitList
    Dim oList As New WeltaRia.SubUnitList()

    If SourceWindow.SubUnitType = TargetType Then
      oList.Add(SourceWindow)
    End If

    For Each oItem As WeltaRia.AWindow In SourceWindow.SubUnits
      ' Each recursive call builds its own list, which is appended here. Matches from deeper
      ' levels therefore come right after their parent's match, in sub-unit order.
      oList.AddRange(SharedLibrary.GetAllSubUnits(oItem, TargetType))
    Next

    Return oList

  End Function

#End Region

#Region "TipToTip Measurement Type Functions"

  ''' <summary>
  ''' Only these five exact texts map to a type. Any other text, including Nothing or an empty
  ''' string, gives Undefined.
  ''' </summary>
  Public Shared Function GetTipToTipType(ByVal TipToTipName As String) As WeltaRia.TipToTipTypes
    Select Case TipToTipName
      Case "Brickmould"
        Return WeltaRia.TipToTipTypes.Brickmould
      Case "Rough Opening"
        Return WeltaRia.TipToTipTypes.RoughOpening
      Case "Glass"
        Return WeltaRia.TipToTipTypes.Glass
      Case "Custom1"
        Return WeltaRia.TipToTipTypes.Custom1
      Case "Custom2"
        Return WeltaRia.TipToTipTypes.Custom2
      Case Else
        Return WeltaRia.TipToTipTypes.Undefined
    End Select
  End Function

  Public Shared Function GetTipToTipType(ByVal SourceWindowset As WeltaRia.AWindowset) As WeltaRia.TipToTipTypes
    ' Takes the backend name of the current answer to the "TipToTip Measurement Type" question and
    ' maps it through the string overload. An unanswered question or an unknown name gives
    ' Undefined.
    Return SharedLibrary.GetTipToTipType(SharedLibrary.QnAHelpers.GetCurrentAnswersName(SourceWindowset, "TipToTip Measurement Type", SharedLibrary.NameTypes.BackendName))
  End Function

#End Region

#Region "TemplateCombo functions"

  Public Shared Function GetTemplateComboID(ByVal SeriesID As Integer, ByVal ProductType As WeltaRia.ProductTypes, _
                                            ByVal Shape As WeltaRia.WindowTypes, _
                                            ByVal BaseProductType As WeltaRia.ProductTypes, _
                                            ByVal ProductConfiguration As WeltaRia.ProductConfigurations) As String
    ' Joins the five numbers as decimal text with no separators. For example, series 12, product
    ' type 3, shape 4, base type 0 and configuration 1 give "123401".
    Return SeriesID.ToString() & CInt(ProductType).ToString() & CInt(Shape).ToString() & CInt(BaseProductType).ToString() & CInt(ProductConfiguration).ToString()
  End Function

  Public Shared Function GetTemplateComboID(ByVal SourceWindow As WeltaRia.AWindow) As String
    Return SharedLibrary.GetTemplateComboID(SourceWindow.SeriesID, SourceWindow.ProductType, SourceWindow.WindowType, SourceWindow.BaseProductType, SourceWindow.ProductConfiguration)
  End Function

#End Region

#Region "Create Standard Units for Windowset"

  ''' <summary>
  ''' Clones the sub-unit, empties the clone's dimensions, and then rebuilds only the sizes that
  ''' become frame sizes. All other attributes stay as the clone copied them. CType raises
  ''' InvalidCastException if Clone does not return a Window.
  ''' </summary>
  Public Shared Function GenerateStandardWindowFromSubUnit(ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.AWindow
    Dim oNewWindow As New WeltaRia.Window()
    oNewWindow = CType(SourceWindow.Clone(), WeltaRia.Window)
    oNewWindow.Dimensions.Clear()

    ' Reads the source window's dimensions, not the clone's list that was just cleared.
    For Each oSize As WeltaRia.Dimension In SourceWindow.Dimensions
      If SharedLibrary.QnAHelpers.IsDimensionVisible(oSize, True) Then
        ' A visible "Glass Width" of 30 becomes a new "Frame Width" of 30, and "Glass Height" maps
        ' the same way. Visible dimensions with any other backend name, and all hidden ones, are
        ' dropped.
        Select Case oSize.BackendName
          Case "Glass Width"
            oNewWindow.Dimensions.Add(SharedLibrary.GenerateDimension("Frame Width", _
                                                                      "Frame Width", _
                                                                      WeltaRia.QuestionTypes.Size, _
                                                                      WeltaRia.MeasurementTypes.Width, _
                                                                      oSize.Value))
          Case "Glass Height"
            oNewWindow.Dimensions.Add(SharedLibrary.GenerateDimension("Frame Height", _
                                                                      "Frame Height", _
                                                                      WeltaRia.QuestionTypes.Size, _
                                                                      WeltaRia.MeasurementTypes.Height, _
                                                                      oSize.Value))
        End Select
      End If
    Next

    Return oNewWindow
  End Function


  ''' <summary>
  ''' Wraps one window in a new windowset. The windowset shares the window's data access, gets a new
  ''' Guid ID, and copies its start point and overall size. Each of the window's sub-units becomes a
  ''' standard window in the new set.
  ''' </summary>
  Public Shared Function GenerateWindowsetFromWindow(ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.AWindowset
    Dim oNewWindowset As New WeltaRia.Windowset(SourceWindow.DataAccess)
    oNewWindowset.ID = Guid.NewGuid()

    oNewWindowset.StartX = SourceWindow.StartX
    oNewWindowset.StartY = SourceWindow.StartY

    For Each oSize As WeltaRia.Dimension In SourceWindow.Dimensions
      If SharedLibrary.QnAHelpers.IsDimensionVisible(oSize, True) Then
        ' A visible "Frame Width" or "Frame Height" becomes "Overall Frame Width" or "Overall
        ' Frame Height" with the same value. Other dimensions are not carried over to the
        ' windowset.
        Select Case oSize.BackendName
          Case "Frame Width"
            oNewWindowset.Dimensions.Add(SharedLibrary.GenerateDimension("Overall Frame Width", _
                                                                         "Overall Frame Width", _
                                                                         WeltaRia.QuestionTypes.Size, _
                                                                         WeltaRia.MeasurementTypes.Width, _
                                                                         oSize.Value))
          Case "Frame Height"
            oNewWindowset.Dimensions.Add(SharedLibrary.GenerateDimension("Overall Frame Height", _
                                                                         "Overall Frame Height", _
                                                                         WeltaRia.QuestionTypes.Size, _
                                                                         WeltaRia.MeasurementTypes.Height, _
                                                                         oSize.Value))
        End Select
      End If
    Next

    oNewWindowset.Width = SourceWindow.Width
    oNewWindowset.Height = SourceWindow.Height

    ' Sub-units are converted in order, so the windowset's Windows list keeps the sub-unit order.
    For Each oNewWindow As WeltaRia.AWindow In SourceWindow.SubUnits
      oNewWindowset.Windows.Add(SharedLibrary.GenerateStandardWindowFromSubUnit(oNewWindow))
    Next
    Return oNewWindowset
  End Function
  ''' <summary>
  ''' The shorter overloads fill the parameters they leave out with fixed defaults: not visible,
  ''' value -1, no unit conversion, Size question type, General measurement, order -1, Unknown
  ''' common logic, unlocked, and not shown in attribute display.
  ''' </summary>
  Public Shared Function GenerateDimension(ByVal BackendName As String, _
                                           ByVal DisplayName As String) As WeltaRia.Dimension
    Return SharedLibrary.GenerateDimension(BackendName, DisplayName, _
                                           False, -1, _
                                           False, _
                                           WeltaRia.QuestionTypes.Size, _
                                           WeltaRia.MeasurementTypes.General, _
                                           -1, _
                                           WeltaRia.CommonLogicValues.Unknown, _
                                           False, False)
  End Function
  Public Shared Function GenerateDimension(ByVal BackendName As String, _
                                           ByVal DisplayName As String, _
                                           ByVal QuestionType As WeltaRia.QuestionTypes) As WeltaRia.Dimension
    Return SharedLibrary.GenerateDimension(BackendName, DisplayName, _
                                           False, -1, _
                                           False, _
                                           QuestionType, _
                                           WeltaRia.MeasurementTypes.General, _
                                           -1, _
                                           WeltaRia.CommonLogicValues.Unknown, _
                                           False, False)
  End Function
  Public Shared Function GenerateDimension(ByVal BackendName As String, _
                                           ByVal DisplayName As String, _
                                           ByVal QuestionType As WeltaRia.QuestionTypes, _
                                           ByVal MeasurementType As WeltaRia.MeasurementTypes) As WeltaRia.Dimension
    Return SharedLibrary.GenerateDimension(BackendName, DisplayName, _
                                           False, -1, _
                                           False, _
                                           QuestionType, _
                                           MeasurementType, _
                                           -1, _
                                           WeltaRia.CommonLogicValues.Unknown, _
                                           False, False)
  End Function
  ''' <summary>
  ''' This is the only short overload that sets the value. Dimensions made here keep Visible False
  ''' and order -1 like the others, including the frame sizes built above.
  ''' </summary>
  Public Shared Function GenerateDimension(ByVal BackendName As String, _
                                           ByVal DisplayName As String, _
                                           ByVal QuestionType As WeltaRia.QuestionTypes, _
                                           ByVal MeasurementType As WeltaRia.MeasurementTypes, _
                                           ByVal DefaultValue As Single) As WeltaRia.Dimension
    Return SharedLibrary.GenerateDimension(BackendName, DisplayName, _
                                           False, DefaultValue, _
                                           False, _
                                           QuestionType, _
                                           MeasurementType, _
                                           -1, _
                                           WeltaRia.CommonLogicValues.Unknown, _
                                           False, False)
  End Function


  ''' <summary>
  ''' Copies each argument onto a new Dimension, one property per parameter. The MeasurementType
  ''' parameter goes into MeasurementKind, and IncludeInAttrDisplay goes into
  ''' IncludeInAttributeDisplay.
  ''' </summary>
  Public Shared Function GenerateDimension(ByVal BackendName As String, _
                                           ByVal DisplayName As String, _
                                           ByVal Visible As Boolean, _
                                           ByVal DefaultValue As Single, _
                                           ByVal ConvertUOM As Boolean, _
                                           ByVal QuestionType As WeltaRia.QuestionTypes, _
                                           ByVal MeasurementType As WeltaRia.MeasurementTypes, _
                                           ByVal Order As Integer, _
                                           ByVal CommonLogicValue As WeltaRia.CommonLogicValues, _
                                           ByVal Locked As Boolean, _
                                           ByVal IncludeInAttrDisplay As Boolean) As WeltaRia.Dimension
    Dim oNewDimension As New WeltaRia.Dimension()
    oNewDimension.BackendName = BackendName
    oNewDimension.DisplayName = DisplayName
    oNewDimension.Visible = Visible
    oNewDimension.Value = DefaultValue
    oNewDimension.ConvertUOM = ConvertUOM
    oNewDimension.QuestionType = QuestionType
    oNewDimension.MeasurementKind = MeasurementType
    oNewDimension.Order = Order
    oNewDimension.CommonLogicValue = CommonLogicValue
    oNewDimension.Locked = Locked
    oNewDimension.IncludeInAttributeDisplay = IncludeInAttrDisplay
    Return oNewDimension
  End Function
#End Region

#Region "Replace ParadigmPerformance Classes"

  Public Shared Function StartPerformanceCounter( _
                                                  ByVal Name As String, _
                                                  ByVal Description As String, _
                                                  ByVal PerformanceList As TormeVex.ParadigmPerformanceList _
                                                 ) As TormeVex.ParadigmPerformance
    ' Purpose : To add and start a counter with the given name, numbering repeated names
    Dim oCounter As TormeVex.ParadigmPerformance = Nothing
    Dim bFound As Boolean
    Dim strSuffix As String

    If Not IsNothing(PerformanceList) Then
      bFound = False
      strSuffix = ""
      ' A name counts as a repeat when it equals Name exactly, or when its text before its last "
      ' -- " equals Name. Example: with "Load" already listed, the new counter is named "Load --
      ' 1". With "Load" and "Load -- 1" listed, the new one is named "Load -- 2".
      For Each oItem As TormeVex.ParadigmPerformance In PerformanceList
        ' The check is "> 0", so a name that starts with " -- " is only compared whole. Also,
        ' strSuffix is overwritten on every match, so the last matching entry the enumeration
        ' visits sets the suffix.
        If oItem.Name.LastIndexOf(" -- ") > 0 Then
          If oItem.Name.Remove(oItem.Name.LastIndexOf(" -- "), oItem.Name.Length - oItem.Name.LastIndexOf(" -- ")) = Name Then
            bFound = True
            strSuffix = oItem.Name.Substring(oItem.Name.LastIndexOf(" -- ") + " -- ".Length)
            ' A suffix that is not numeric is reused unchanged, so listing "Load -- x" yields
            ' another "Load -- x".
            If IsNumeric(strSuffix) Then
              strSuffix = CStr(CInt(strSuffix) + 1)
            End If
          End If
        ElseIf oItem.Name = Name Then
          bFound = True
          strSuffix = "1"
        End If
      Next

      ' The counter is added under the plain name and renamed afterwards. It is started only after
      ' the rename, so its timing begins once its final name is set. A Nothing list returns
      ' Nothing and starts nothing.
      oCounter = PerformanceList.AddCounter(Name, Description)
      If bFound Then
        With oCounter
          .Name = .Name & " -- " & strSuffix
        End With
      End If
      oCounter.Start()
    End If

    Return oCounter

  End Function

  Public Shared Function p_StopPerformanceCounter( _
                                                   ByVal Name As String, _
                                                   ByVal PerformanceList As TormeVex.ParadigmPerformanceList _
                                                  ) As Boolean
    ' Purpose : To stop the counter with the given name
    Dim oItem As TormeVex.ParadigmPerformance

    ' Stops every counter whose name matches exactly, not just the first one. It returns True even
    ' when no counter matches or the list is Nothing.
    If Not IsNothing(PerformanceList) Then
      For Each oItem In PerformanceList
        If oItem.Name = Name Then
          oItem.Stop()
        End If
      Next
    End If

    Return True

  End Function

  ''' <summary>
  ''' Matches by the counter's current name, so counters renamed with a " -- n" suffix are stopped
  ''' under their suffixed name. It returns False only for a Nothing counter; a Nothing list still
  ''' gives True from the helper.
  ''' </summary>
  Public Shared Function StopPerformanceCounter( _
                                                 ByVal PerformanceCounter As TormeVex.ParadigmPerformance, _
                                                 ByVal PerformanceList As TormeVex.ParadigmPerformanceList) As Boolean

    If Not IsNothing(PerformanceCounter) Then
      Return p_StopPerformanceCounter(PerformanceCounter.Name, PerformanceList)
    End If

    ' Failure if we get to here
    Return False

  End Function

#End Region

#Region "GetAllWindowObjects"
  ''' <summary>
  ''' Flattens every windowset in the group, in windowset order, using the windowset overload.
  ''' </summary>
  Public Shared Function GetAllWindowObjects(ByVal SourceWindowGroup As WeltaRia.AWindowGroup) As WeltaRia.AWindow()

    Dim oList As New List(Of WeltaRia.AWindow)
    For Each oWindowset As WeltaRia.AWindowset In SourceWindowGroup.WindowSets
      oList.AddRange(SharedLibrary.GetAllWindowObjects(oWindowset))
    Next

    Return oList.ToArray

  End Function

  ''' <summary>
  ''' Sub-units and their descendants come first, then windows and their descendants, each parent
  ''' before its children. Example: a sub-unit A with a child A1 and one window W give [A, A1, W].
  ''' </summary>
  Public Shared Function GetAllWindowObjects(ByVal SourceWindowset As WeltaRia.AWindowset) As WeltaRia.AWindow()
    Dim oList As New List(Of WeltaRia.AWindow)

    For Each oWindow2 As WeltaRia.AWindow In SourceWindowset.SubUnits
      oList.Add(oWindow2)
      oList.AddRange(SharedLibrary.GetAllWindowObjects(oWindow2))
    Next

    For Each oWindow1 As WeltaRia.AWindow In SourceWindowset.Windows
      oList.Add(oWindow1)
      oList.AddRange(SharedLibrary.GetAllWindowObjects(oWindow1))
    Next

    Return oList.ToArray

  End Function
  ''' <summary>
  ''' Returns only the descendants of the window, never the window itself. Each descendant comes
  ''' before its own descendants.
  ''' </summary>
  Public Shared Function GetAllWindowObjects(ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.AWindow()
    Dim oList As New List(Of WeltaRia.AWindow)

    For Each oWindow As WeltaRia.AWindow In SourceWindow.SubUnits
      oList.Add(oWindow)
      oList.AddRange(SharedLibrary.GetAllWindowObjects(oWindow))
    Next
    Return oList.ToArray

  End Function
#End Region

#Region "String compression/decompression"

  ''' <summary>
  ''' Output layout: a 4-byte prefix holding the UTF-8 byte count of the source, then the gzip data,
  ''' encoded as Base64. For "abc" the prefix is 3, stored as 03 00 00 00 on a little-endian
  ''' machine.
  ''' </summary>
  Public Shared Function CompressString(ByVal SourceString As String) As String
    Dim oByteSrc() As Byte = System.Text.Encoding.UTF8.GetBytes(SourceString)

    Dim oDestination As New MemoryStream()
    ' The stream is left open (True) so that disposing the compressor writes the gzip footer while
    ' oDestination can still be read afterwards.
    Using oCompressor As New Compression.GZipStream(oDestination, Compression.CompressionMode.Compress, True)
      oCompressor.Write(oByteSrc, 0, oByteSrc.Length)
    End Using
    oDestination.Position = 0

    Dim oBufNoLen As New MemoryStream
    ' VB array bounds are inclusive, so this buffer is one byte longer than the compressed data
    ' and ends in a zero byte. The buffer at 447 adds another zero in the same way. If the gzip
    ' data is 20 bytes, oBuf holds 21 and oBuf2 holds 26.
    Dim oBuf(CInt(oDestination.Length)) As Byte
    oDestination.Read(oBuf, 0, oBuf.Length)
    Dim oBuf2(oBuf.Length + 4) As Byte
    Buffer.BlockCopy(oBuf, 0, oBuf2, 4, oBuf.Length)
    Buffer.BlockCopy(BitConverter.GetBytes(oByteSrc.Length), 0, oBuf2, 0, 4)
    Return Convert.ToBase64String(oBuf2)
  End Function

  Public Shared Function DecompressString(ByVal SourceString As String) As String
    Dim oBuf() As Byte
    Dim oBuf2() As Byte
    Dim intTotal As Integer = 0
    oBuf = Convert.FromBase64String(SourceString)
    Dim oMsToDecompress As New MemoryStream()
    Using oMsToDecompress
      ' The prefix is read with BitConverter in machine byte order, which matches the way
      ' CompressString wrote it. Input shorter than 4 bytes makes ToInt32 throw.
      Dim DestLen As Integer = BitConverter.ToInt32(oBuf, 0)
      ' The first 4 bytes hold the original length, the compressed data follows
      oMsToDecompress.Write(oBuf, 4, oBuf.Length - 4)
      oBuf2 = New Byte(DestLen) {}
      oMsToDecompress.Position = 0
      Using oGzipStream As New Compression.GZipStream(oMsToDecompress, Compression.CompressionMode.Decompress)
        Dim intRead As Integer = -1
        ' GZipStream may return fewer bytes than asked for, so reads repeat until DestLen bytes
        ' arrive or a read returns 0. Trailing zero padding after the gzip data is never decoded
        ' into text.
        Do While intTotal < DestLen AndAlso intRead <> 0
          intRead = oGzipStream.Read(oBuf2, intTotal, DestLen - intTotal)
          intTotal += intRead
        Loop
      End Using
      ' Only the intTotal bytes actually read are decoded. The spare slot in oBuf2, which is
      ' DestLen + 1 long, is ignored.
      Return System.Text.Encoding.UTF8.GetString(oBuf2, 0, intTotal)
    End Using
  End Function

#End Region

#Region "Object Data Access Helpers"

  Public Shared Function LookupBOMAttribute(ByVal SourceDataAccess As WeltaRia.Data.IDataAccess, ByVal GroupID As String, ByVal ParamArray Fields() As String) As Object
    ' Purpose : Helper function to form the query before calling the actual LookupAttribute of the DataModule
    Dim strColumns() As String
    ReDim strColumns(2)
    strColumns(0) = ""
    strColumns(1) = ""
    strColumns(2) = ""
    ' there are 3 sets of 30
    Dim intColumnCount As Integer = 1
    ' Fields are dealt round-robin into the three columns, and from the fourth field on each one
    ' is joined with "||". Example: a, b, c, d, e give "a||d", "b||e", "c". With no fields, all
    ' three columns are empty strings.
    For i As Integer = 0 To Fields.Length - 1
      If i > 2 Then
        strColumns(intColumnCount - 1) += "||"
      End If
      strColumns(intColumnCount - 1) += Fields(i)
      If (i + 1) Mod 3 = 0 Then
        intColumnCount = 1
      Else
        intColumnCount += 1
      End If
    Next
    ' The three column strings and the group ID go to the data access's LookupAttribute, and its
    ' result is returned unchanged.
    Return SourceDataAccess.LookupAttribute(strColumns(0), strColumns(1), strColumns(2), GroupID)
  End Function

#End Region

#Region "ADP Sync Helper Methods"

  ''' <summary>
  ''' AndAlso skips the cast when ADP is Nothing, which gives False. An ADP of any type other than
  ''' AAdvacnedDrawingParametric raises InvalidCastException. The windowset, group and mull checks
  ''' below follow the same rule.
  ''' </summary>
  Public Shared Function IsWindowADPSynced(ByVal SourceWindow As WeltaRia.AWindow) As Boolean
    If Not SourceWindow.ADP Is Nothing AndAlso _
      CType(SourceWindow.ADP, AAdvacnedDrawingParametric).SyncingEnabled Then
      Return True
    End If
    Return False
  End Function

  Public Shared Function IsWindowsetADPSynced(ByVal SourceWindowset As WeltaRia.AWindowset) As Boolean
    If Not SourceWindowset.ADP Is Nothing AndAlso CType(SourceWindowset.ADP, AAdvacnedDrawingParametric).SyncingEnabled Then
      Return True
    End If
    Return False
  End Function

  Public Shared Function IsWindowGroupADPSynced(ByVal SourceWindowGroup As WeltaRia.AWindowGroup) As Boolean
    If Not SourceWindowGroup.ADP Is Nothing AndAlso CType(SourceWindowGroup.ADP, AAdvacnedDrawingParametric).SyncingEnabled Then
      Return True
    End If
    Return False
  End Function

  Public Shared Function IsMullADPSynced(ByVal SourceMull As WeltaRia.Mull) As Boolean
    If Not SourceMull.ADP Is Nothing AndAlso CType(SourceMull.ADP, AAdvacnedDrawingParametric).SyncingEnabled Then
      Return True
    End If
    Return False
  End Function
#End Region

End Class

#Region "Utility Classes"
Partial Public Class SharedLibrary


  Partial Public Class QnAHelpers

    ''' <summary>
    ''' Returns True when oCallSize was changed. Matching uses exact floating-point equality with
    ''' oSize.Value, so 36.0 and 35.9999 do not match.
    ''' </summary>
    Public Shared Function SyncSizeToCallSize(ByVal window As WeltaRia.AWindow, ByVal oSize As WeltaRia.Dimension, ByVal oCallSize As WeltaRia.Dimension) As Boolean
      'Sync the size the system calculated with the user-measured frame size.
      Dim bChanged As Boolean

      If Not oCallSize.CurrentAnswer Is Nothing AndAlso oCallSize.CurrentAnswer.FloatValue = oSize.Value Then
        ' Answers match, no sync needed
        Return False
      End If

      ' Loop through the possible answers to find a suitable answer to sync to
      bChanged = False
      ' Hidden answers are skipped even when their value matches. The first visible match in
      ' Answers order is the one selected.
      For Each oAnswer As WeltaRia.Answer In oCallSize.Answers
        If oAnswer.Visible AndAlso oAnswer.FloatValue = oSize.Value Then
          ' suitable answer found, sync to it and break the loop
          oCallSize.CurrentAnswer = oAnswer
          bChanged = True
          Exit For
        End If
      Next

      ' This branch tests the call size's own Value, not oSize.Value. When nothing matches and
      ' that Value is negative, the method returns False and changes nothing.
      If Not bChanged AndAlso oCallSize.Value >= 0 Then
        ' No suitable answer found, but we have a valid sizeable value to change to.
        ' We will change the Custom answer.
        oCallSize.CurrentAnswer = oCallSize.Answers("Custom")
        If oCallSize.CurrentAnswer Is Nothing Then
          ' We know SizeUsingFrame is good since there's a measured value. But even though
          ' SizeUsingFrame is calcable, SizeCalc may still be calcable (e.g assembleto Main frame).
          ' So the fact that the main frame Custom answer gets selected will cause SizeCalc to become 
          ' UnCalcable, its rules will be blanked and we might as well just do oCallSize.Value=-99 to 
          ' make it uncalcable.
          oCallSize.Value = -99
        End If
        ' Reached in both outcomes, so True is also returned after the fallback to -99.
        bChanged = True
      End If

      Return bChanged

    End Function

#Region "Copy Question Answer"
    ''' <summary>
    ''' A Nothing or empty group name searches all groups with FindQuestion, in both windows. A
    ''' named group is looked up in each window, and if that group or question is missing, nothing
    ''' is copied. The Boolean result is returned as Object.
    ''' </summary>
    Public Shared Function CopyQuestionAnswer(ByVal FromWindow As WeltaRia.AWindow, _
                                              ByVal ToWindow As WeltaRia.AWindow, _
                                              ByVal QuestionGroupName As String, _
                                              ByVal QuestionName As String) As Object
      Dim bSetCustom As Boolean = False

      Dim oFromQuestion As WeltaRia.Question = Nothing
      If QuestionGroupName Is Nothing OrElse QuestionGroupName.Length = 0 Then
        'search all groups for this question
        oFromQuestion = FromWindow.QuestionGroups.FindQuestion(QuestionName)
      Else
        Dim oSrcQuestionGroup As WeltaRia.QuestionGroup = FromWindow.QuestionGroups(QuestionGroupName)
        If Not oSrcQuestionGroup Is Nothing Then
          oFromQuestion = oSrcQuestionGroup.Questions(QuestionName)
        End If
      End If

      If Not oFromQuestion Is Nothing Then
        Dim oToQuestion As WeltaRia.Question = Nothing
        If QuestionGroupName Is Nothing OrElse QuestionGroupName.Length = 0 Then
          oToQuestion = ToWindow.QuestionGroups.FindQuestion(QuestionName)
        Else
          Dim oDstQuestionGroup As WeltaRia.QuestionGroup = ToWindow.QuestionGroups(QuestionGroupName)
          If Not oDstQuestionGroup Is Nothing Then
            oToQuestion = oDstQuestionGroup.Questions(QuestionName)
          End If
        End If

        If Not oToQuestion Is Nothing Then
          ' The target question's type decides what is copied; the source question's type is not
          ' checked. Size and Text copy the current value even if it is empty. Any other type
          ' copies nothing and leaves the result False.
          Select Case oToQuestion.QuestionType
            Case WeltaRia.QuestionTypes.Size
              oToQuestion.CurrentFloatValue = oFromQuestion.CurrentFloatValue
              bSetCustom = True
            Case WeltaRia.QuestionTypes.Text
              oToQuestion.CurrentStringValue = oFromQuestion.CurrentStringValue
              bSetCustom = True
            Case WeltaRia.QuestionTypes.Choice, WeltaRia.QuestionTypes.Landscape
              ' A Choice or Landscape answer is copied by backend name together with the source's
              ' AnsweredBy. A source with no current answer leaves the target unchanged and
              ' returns False.
              If Not oFromQuestion.CurrentAnswer Is Nothing Then
                bSetCustom = True
                oToQuestion.SetCurrentAnswerByAnswerNameAndAnsweredBy(oFromQuestion.CurrentAnswer.BackendName, oFromQuestion.AnsweredBy)
              End If
          End Select
        End If
      End If
      Return bSetCustom
    End Function
#End Region
  End Class

End Class
#End Region
