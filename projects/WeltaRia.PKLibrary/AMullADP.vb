Imports TormeVex

''' <summary>
''' Placeholder for design pattern strategy.  When this object is specified as the holding ADP, mulls will be modeled by this
''' parametric as components rather than creating MullSkeletonParametrics inside of this parametric.
''' </summary>
Public MustInherit Class AMullADP
    Inherits AEUEFParametric

    Private m_eOrientation As MullOrientations

    ''' <summary>
    ''' Specifies that the horizontal or vertical orientation of the Mull
    ''' </summary>
    ''' <returns>A MullOrientation object</returns>
    Public Property MullOrientation() As MullOrientations
        Get
            Return m_eOrientation
        End Get
        Set(ByVal Value As MullOrientations)
            ' The notification fires only on an actual change of orientation.
            If m_eOrientation <> Value Then
                m_eOrientation = Value
                OnPropertyChanged("MullOrientation")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Adds additional check to handle Hold Width and Hold Height properties
    ''' </summary>
    ''' <param name="PropertyName">The unique key used to denote that a property has changed</param>
    ''' <param name="TargetOther">The member variable that the property was trying to be synced to</param>
    ''' <returns>Returns True if syncing is required for the property</returns>
    ''' <remarks>
    ''' This method should not included syncing logic
    ''' </remarks>
    Protected Overrides Function IsSyncRequiredForOther(ByVal PropertyName As String, ByVal TargetOther As Object) As Boolean
        ' Hold Width only applies to horizontal mulls and Hold Height only to vertical ones. Any
        ' other combination, or no assigned mull, falls through to the base check.
        Select Case PropertyName
            Case Is = "Hold Width"
                If MullOrientation = MullOrientations.Horizontal And AssignedMull IsNot Nothing Then
                    Dim eSizingMethod As MeasurementSizingMethods = GetHMullHoldWidth()
                    ' With no width measurement info, a missing entry counts as Standard. Sync is
                    ' then needed only when the neighbours ask for Fixed or Proportional.
                    If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                        Return GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod <> eSizingMethod
                    Else
                        Return eSizingMethod <> MeasurementSizingMethods.Standard
                    End If
                End If
            Case Is = "Hold Height"
                If MullOrientation = MullOrientations.Vertical And AssignedMull IsNot Nothing Then
                    Dim eSizingMethod As MeasurementSizingMethods = GetVMullHoldHeight()
                    If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                        Return GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod <> eSizingMethod
                    Else
                        Return eSizingMethod <> MeasurementSizingMethods.Standard
                    End If
                End If
        End Select

        Return MyBase.IsSyncRequiredForOther(PropertyName, TargetOther)
    End Function

    ''' <summary>
    ''' Syncs measurmements associated with hold width and hold height from the AssignedMull.
    ''' </summary>
    ''' <param name="PropertyName">Standard key used to denote a property</param>
    ''' <param name="TargetOther">The member variable that the property was trying to be synced to</param>
    ''' <remarks>
    ''' This method performs all the appropriate syncing logic.
    ''' </remarks>
    Protected Overrides Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetOther As Object)
        Select Case PropertyName
            Case Is = "Hold Width"
                If MullOrientation = MullOrientations.Horizontal And AssignedMull IsNot Nothing Then
                    ' This uses the same test as IsSyncRequiredForOther. The measurement is
                    ' replaced only when the sizing method differs, so repeated syncs leave an
                    ' unchanged measurement alone.
                    Dim eSizingMethod As MeasurementSizingMethods = GetHMullHoldWidth()
                    Dim bPerformOperation As Boolean = True
                    If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                        bPerformOperation = GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod <> eSizingMethod
                    End If
                    If bPerformOperation Then
                        SetMeasurementInfo(ExtendedMeasurementTypes.Width, _
                            AMeasurementInfo.GetMeasurementInfo(eSizingMethod, False))
                    End If
                    ' A handled property returns here and skips the base sync. An orientation
                    ' mismatch or no mull falls through to the base.
                    Return
                End If
            Case Is = "Hold Height"
                If MullOrientation = MullOrientations.Vertical And AssignedMull IsNot Nothing Then
                    Dim eSizingMethod As MeasurementSizingMethods = GetVMullHoldHeight()
                    Dim bPerformOperation As Boolean = True
                    If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                        bPerformOperation = GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod <> eSizingMethod
                    End If
                    If bPerformOperation Then
                        SetMeasurementInfo(ExtendedMeasurementTypes.Height, _
                            AMeasurementInfo.GetMeasurementInfo(eSizingMethod, False))
                    End If
                    Return
                End If
        End Select

        MyBase.SyncFromAssignedOther(PropertyName, TargetOther)
    End Sub

    ''' <summary>
    ''' Gets the HoldWidth setting for horizontal mull
    ''' </summary>
    ''' <returns>Returns the MeasurementSizingMethod to be applied to the ADP</returns>
    Private Function GetHMullHoldWidth() As MeasurementSizingMethods
        ' Fixed outranks Proportional, which outranks Standard. A Fixed top window returns at
        ' once, while a Proportional top can still be raised by the bottom window. Example: top
        ' "Yes - Proportional" and bottom "Yes - Fixed" give Fixed.
        Dim eMethod As MeasurementSizingMethods = MeasurementSizingMethods.Standard

        If AssignedMull IsNot Nothing Then
            ' Handle Top Windows
            If AssignedMull.TopWindows.Count = 1 Then
                Dim oWindow As AWindow = TryCast(AssignedMull.TopWindows(0), AWindow)

                ' The window's Hold Width counts only when its width equals the mull width to five
                ' decimals.
                If GeneralMath.EqualWithinFiveDecimals(AssignedMull.Width, oWindow.Width) Then
                    Dim oDimension As Dimension = oWindow.Dimensions("Hold Width")
                    If oDimension IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                        ' Answers other than these two backend names leave the current method
                        ' unchanged.
                        If oDimension.CurrentAnswer.BackendName = "Yes - Fixed" Then
                            Return MeasurementSizingMethods.Fixed
                        ElseIf oDimension.CurrentAnswer.BackendName = "Yes - Proportional" Then
                            eMethod = MeasurementSizingMethods.Proportional
                        End If
                    End If
                End If
            End If

            'Handle Bottom Windows
            If AssignedMull.BottomWindows.Count = 1 Then
                Dim oWindow As AWindow = TryCast(AssignedMull.BottomWindows(0), AWindow)

                If GeneralMath.EqualWithinFiveDecimals(AssignedMull.Width, oWindow.Width) Then
                    Dim oDimension As Dimension = oWindow.Dimensions("Hold Width")
                    If oDimension IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                        If oDimension.CurrentAnswer.BackendName = "Yes - Fixed" Then
                            Return MeasurementSizingMethods.Fixed
                        ElseIf oDimension.CurrentAnswer.BackendName = "Yes - Proportional" Then
                            eMethod = MeasurementSizingMethods.Proportional
                        End If
                    End If
                End If
            End If
        End If

        Return eMethod
    End Function

    ''' <summary>
    ''' Gets the HoldHeight setting for vertical mull
    ''' </summary>
    ''' <returns>Returns the MeasurementSizingMethod to be applied to the ADP</returns>
    Private Function GetVMullHoldHeight() As MeasurementSizingMethods
        ' Same priority as the width case: Fixed returns at once, and a Proportional left window
        ' can still be raised to Fixed by the right one.
        Dim eMethod As MeasurementSizingMethods = MeasurementSizingMethods.Standard

        If AssignedMull IsNot Nothing Then
            ' Handle Left Windows
            If AssignedMull.LeftWindows.Count = 1 Then
                Dim oWindow As AWindow = TryCast(AssignedMull.LeftWindows(0), AWindow)

                If GeneralMath.EqualWithinFiveDecimals(AssignedMull.Height, oWindow.Height) Then
                    Dim oDimension As Dimension = oWindow.Dimensions("Hold Height")
                    If oDimension IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                        If oDimension.CurrentAnswer.BackendName = "Yes - Fixed" Then
                            Return MeasurementSizingMethods.Fixed
                        ElseIf oDimension.CurrentAnswer.BackendName = "Yes - Proportional" Then
                            eMethod = MeasurementSizingMethods.Proportional
                        End If
                    End If
                End If
            End If

            'Handle Right Windows
            If AssignedMull.RightWindows.Count = 1 Then
                Dim oWindow As AWindow = TryCast(AssignedMull.RightWindows(0), AWindow)

                If GeneralMath.EqualWithinFiveDecimals(AssignedMull.Height, oWindow.Height) Then
                    Dim oDimension As Dimension = oWindow.Dimensions("Hold Height")
                    If oDimension IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                        If oDimension.CurrentAnswer.BackendName = "Yes - Fixed" Then
                            Return MeasurementSizingMethods.Fixed
                        ElseIf oDimension.CurrentAnswer.BackendName = "Yes - Proportional" Then
                            eMethod = MeasurementSizingMethods.Proportional
                        End If
                    End If
                End If
            End If
        End If

        Return eMethod
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)
        Writer.WriteStartElement("MullOrientation", Nothing)
        ' The orientation is stored as its integer enum value and read back with CInt.
        Writer.WriteAttributeString("Value", CInt(MullOrientation).ToString())
        Writer.WriteEndElement()
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim strBuilder As String = ""
        Select Case SourceNode.Name
            Case Is = "MullOrientation"
                ' A non-numeric value makes CInt throw, so the attribute must hold the integer
                ' written by AppendCustomSerialization.
                MullOrientation = CType(CInt(FoundStandardValue), MullOrientations)
            Case Else
                ' Other nodes are handled by the base, and its returned text is accumulated.
                strBuilder &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return strBuilder
    End Function
End Class
