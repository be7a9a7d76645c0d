''' <summary>
''' Allows a Window Group to wrapped into a ADP Manager so that the ADPs assigned to the components of the window group can be recalculated
''' </summary>
Public Class WrappedWindowGroupADPManager
    Inherits AEUEFParametric

    Private oGroupADP As AADPGroupManager = Nothing

    ''' <summary>
    ''' The ADPGroupManager of the top level Group ADP.
    ''' </summary>
    Public Property GroupADP() As AADPGroupManager
        Get
            Return oGroupADP
        End Get
        Set(ByVal Value As AADPGroupManager)
            ' The change notification is raised only when a different instance is assigned.
            ' Reassigning the same manager is silent.
            If oGroupADP IsNot Value Then
                oGroupADP = Value
                OnPropertyChanged("GroupADP")
            End If
        End Set
    End Property

    Public Overrides Sub CreateChildADPs()
        MyBase.CreateChildADPs()
        ' Any previous group manager is replaced by a new WindowGroupADPGroupManager, which is
        ' then announced as a sub parametric.
        GroupADP = New WindowGroupADPGroupManager()
        OnSubParametricAdded(Me, GroupADP)
    End Sub

    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oChildADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        If Not GroupADP Is Nothing Then
            oChildADPs.Add(GroupADP)
            If SearchRecursively Then
                ' With recursion, the group manager's descendants follow the group manager itself
                ' in the returned array.
                oChildADPs.AddRange(GroupADP.GetChildADPs(SearchRecursively))
            End If
        End If

        Return oChildADPs.ToArray()
    End Function

    ''' <summary>
    ''' Automatically creates bindings between extended measurements the ADP and the correct window group dimensions.  Also, make changes to the window group that are completely reqired to display an ADP
    ''' </summary>
    ''' <remarks>
    ''' Associated property values can be manually set when the base method is not called, so that the standard values are not overwritten incorrectly.
    ''' </remarks>
    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()

        ' Extra bindings are added only for window group assignments. Other assigned types keep
        ' the base bindings alone.
        Select Case AssignedType
            Case Is = ADPAssignedItemTypes.WindowGroup
                Dim oDimension As Dimension
                ' Each dimension is bound only when the window group defines it under this exact
                ' name.
                oDimension = AssignedWindowGroup.Dimensions("Manage Sizing")
                If oDimension IsNot Nothing Then
                    PropertyToDimension.Add("ManageSizing", oDimension)
                End If

                oDimension = AssignedWindowGroup.Dimensions("Sizing Method")
                If oDimension IsNot Nothing Then
                    PropertyToDimension.Add("SizingMethod", oDimension)
                End If

                PropertyToOther.Add("RawADPs", Nothing)
                PropertyToOther.Add("SizingManager", Nothing)
                ' SizingMethod can sit in both maps: bound to the dimension when it exists, and
                ' always to the group's GrowSize.
                PropertyToOther.Add("SizingMethod", AssignedWindowGroup.GrowSize)
                PropertyToOther.Add("StartYCalculationsPKManaged", Nothing)
        End Select


    End Sub

End Class
