Option Explicit On
Imports System.Collections
Imports System.Collections.Generic
Imports System.Enum
Imports System.Math
Imports System.Decimal
Imports System.xml
Imports VB = Microsoft.VisualBasic

Imports WeltaRia
Imports WeltaRia.Unit
Imports WeltaRia.PKLibrary.WinHelp
Imports WeltaRia.PKLibrary.CSSharedFunctions.ListExtension

Imports WeltaRia.PKLibrary.WindowClass

''' <summary>
''' Common Configurator Shared Functions
''' </summary>
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "Stile and Rail Sash Locks"
    '***********************************************************************
    ''' Function    : GetSRLockStileOffset
    ''' 
    ''' Description : Returns the offset for the stile
    '''               based on the Sash Lock backend value
    ''' 
    ''' Parameters  : oStile - AWindow object reference to the stile subunit
    '''               bReturnSlabSizePositionOffset - True, to have this function 
    '''                 return the offset value used for positioning the edges
    '''                 of the slab window
    ''' 
    ''' Returns     : Offset value as type float - measured in inches
    Public Overloads Shared Function GetSRLockStileOffset(
        ByVal oStile As AWindow,
        ByVal bReturnSlabSizePositionOffset As Boolean) As Single

        Dim oWindow As AWindow
        Dim oParentWindow As AWindow
        Dim sVentOpHand As String
        Dim sStileSpecificOffset As String
        Dim sOffsetHand As String
        Dim bIsExteriorDoor As Boolean
        Dim bIsDoorTransom As Boolean
        Dim sOpHand As String
        Dim sOpSize As String
        Dim sTransomHing As String
        Dim sPanStyle As String
        Dim sVentOpHand2 As String
        Dim sStickingStyle As String
        Dim sSashConstruct As String
        Dim sAstragal As String
        Dim sSRLockOffset As String

        GetSRLockStileOffset = 0

        If Not oStile Is Nothing AndAlso oStile.SubUnitType = SubUnitTypes.amtStile Then

            oWindow = GetParentWindow(oStile, SubUnitTypes.amtWindow)
            oParentWindow = GetParentWindow(oStile, SubUnitTypes.amtSash)

            'determine whether this is an exterior door or a swinging door transom
            bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
            ' A swinging door transom counts only when the product type name contains the
            ' Casement type name, ignoring case.
            bIsDoorTransom = CC_IsSwingingDoorTransom(oWindow) AndAlso oWindow.ProductType.ToString.ToLower.Contains(ProductTypes.Casement.ToString.ToLower)

            If bIsExteriorDoor Or bIsDoorTransom Then
                sOpSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                sStickingStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
                sVentOpHand = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                sOpHand = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
                sPanStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
                sAstragal = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal", True, "")
                sTransomHing = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                sSashConstruct = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True, "")
                sVentOpHand2 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True, "")

                sOffsetHand = sVentOpHand
                ' For transoms the hinging answer is replaced by "S", so all transoms share
                ' lookup keys whatever their hinging.
                If CC_IsSwingingDoorTransom(oWindow) Then
                    sOffsetHand = "S"
                End If
                ' Only the two venting answers add a suffix. Any other sidelite operation
                ' leaves the key without one.
                Select Case sVentOpHand2
                    Case "Venting - Hinge Left"
                        sOffsetHand += "-L"
                    Case "Venting - Hinge Right"
                        sOffsetHand += "-R"
                End Select
                'hinging - sidelite operation - operation
                sOffsetHand &= "-" & sOpHand

                If CC_IsVistaLuxe(oWindow) Then
                    sOffsetHand += ("-VistaLuxe")
                End If

                ' The key has the form hinging[-L|-R]-operation[-VistaLuxe]. For example,
                ' hinging "X" with "Venting - Hinge Right" and operation "Y" gives "X-R-Y". On
                ' a transom, "S" takes the place of the hinging. oParentWindow is read here
                ' without a check, so a door or transom stile must sit under a sash.
                sStileSpecificOffset = CommonConstants.PK_LookupAttribute(oWindow, "280", sOffsetHand, oParentWindow.SubUnitName, oStile.SubUnitName)

                ' A blank or non-numeric lookup leaves the offset at 0.
                If IsNumeric(sStileSpecificOffset) Then
                    GetSRLockStileOffset = CType(sStileSpecificOffset, Single)
                End If

                ' With bReturnSlabSizePositionOffset True, the Craftsman sign flip and the
                ' Wood reset are skipped, so the raw table value comes back.
                If Not bReturnSlabSizePositionOffset AndAlso GetSRLockStileOffset <> 0 Then

                    If sOpSize = "Craftsman" Then
                        GetSRLockStileOffset = -GetSRLockStileOffset
                    End If

                    ' Wood sticking drops the offset to 0. This does not happen for Craftsman,
                    ' Full Lite, any Fixed sash construction, or 1 Lite Over 1 Lite with no
                    ' construction answer.
                    If sStickingStyle = "Wood" And Not sOpSize = "Craftsman" _
                        And Not sPanStyle = "Full Lite" And Not sSashConstruct.Contains("Fixed") _
                        And Not (sPanStyle = "1 Lite Over 1 Lite" And sSashConstruct = "") Then
                        GetSRLockStileOffset = 0
                    End If
                End If

                ' The astragal check runs in both modes. It can zero even the slab positioning
                ' offset.
                If GetSRLockStileOffset <> 0 Then
                    Select Case sAstragal
                        Case "No Astragal - 3/8"" Gap", "No Astragal - 1/2"" Gap"
                            sSRLockOffset = CommonConstants.PK_LookupAttribute(oParentWindow, "202", sTransomHing, oParentWindow.SubUnitName, sOpHand)
                            ' A second lookup that gives L or R for a no-astragal gap means no
                            ' stile offset applies.
                            If sSRLockOffset = "L" Or sSRLockOffset = "R" Then
                                GetSRLockStileOffset = 0
                            End If
                    End Select
                End If
            End If
        End If

    End Function
#End Region

#Region "Pricing Costing"
    ''' <summary>
    ''' Get the parameters used in pricing for the panel stickings on an S&R.
    ''' </summary>
    ''' <param name="oWindow">The sash/vent we are pricing.</param>
    ''' <returns>Returns the sash/vent stile width</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSRPanelStickingWidth(
        ByVal oWindow As AWindow) As Single

        Dim dRailDimension As Single
        Dim sPanStyle As String

        Dim sGrilleType As String

        Dim sModel As String

        Dim sStickingStyle As String

        Dim sSashConstruct As String

        Dim ShortRailStickings As Boolean

        Dim IsNestedVent As Boolean

        Dim PanelThickness As String

        ' The default is 5/8. It is returned unchanged for a null window and for products that
        ' are not casement.
        dRailDimension = 0.625

        If Not oWindow Is Nothing Then
            Dim ParentWindow As AWindow = GetParentWindow(oWindow, SubUnitTypes.amtWindow)
            If ParentWindow.ProductType.ToString.ToLower.Contains(ProductTypes.Casement.ToString.ToLower) Then

                sStickingStyle = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Sash Material", True, "")
                sPanStyle = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Panel Style", True, "")
                PanelThickness = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Panel Thickness", True, "")
                sGrilleType = GetGrilleAppBackEndValue(ParentWindow.Grilleapp)
                sModel = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Model", True, "")
                sSashConstruct = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Sash Construction", True, "")

                ShortRailStickings = CC_IsMultiSlide(ParentWindow)
                IsNestedVent = CC_IsVivante(ParentWindow)

                ' A nested vent gets 3/4 whatever its other answers, because this test comes
                ' before the narrow-sticking rule.
                If IsNestedVent Then
                    dRailDimension = 0.75
                ElseIf Not (ShortRailStickings _
                        Or oWindow.SeriesName = "VistaLuxe Collection" _
                        Or sPanStyle = "Specify Stiles and Rails" _
                        Or sPanStyle.Contains("Custom")) _
                    AndAlso ((sStickingStyle = "Wood" _
                        And PanelThickness = "1 3/4""" _
                        And Not sPanStyle = "Full Lite" _
                        And Not sGrilleType = "Performance Divided Lites" _
                        And Not sModel = "Craftsman" _
                        And Not sSashConstruct.Contains("Fixed") _
                        And Not (sPanStyle = "1 Lite Over 1 Lite" And sSashConstruct = "")) _
                    Or (sModel = "Craftsman" _
                        And PanelThickness = "1 3/4""" _
                        And Not sPanStyle = "Full Lite" _
                        And Not sSashConstruct.Contains("Fixed"))) Then

                    ' 7/16 sticking applies only to 1 3/4" panels. For Wood this excludes Full
                    ' Lite, Performance Divided Lites, Craftsman, Fixed construction, and 1
                    ' Lite Over 1 Lite with no construction. For Craftsman it excludes Full
                    ' Lite and Fixed.
                    dRailDimension = 0.4375
                End If
            End If
        End If
        Return dRailDimension

    End Function

    Public Shared Function IsStileAndRailOverlapProduct(ByVal SourceWindow As AWindow) As Boolean
        ' Only the two classic round-top base types count, and only when the product type name
        ' contains Casement.
        Dim IsOverlapProduct As Object = False
        If SourceWindow IsNot Nothing Then
            If SourceWindow.ProductType.ToString.ToLower.Contains(ProductTypes.Casement.ToString.ToLower) Then
                Select Case SourceWindow.BaseProductType
                    Case ProductTypes.ClassicRoundTopAwning, ProductTypes.ClassicRoundStandardCasement
                        IsOverlapProduct = True
                End Select
            End If
        End If
        Return CBool(IsOverlapProduct)
    End Function
    Public Shared Sub SetConfiguratorIsSyncingWindowsetsFlag(ByVal IsSyncing As Boolean, ByVal PropertyBag As Hashtable)
        If PropertyBag IsNot Nothing Then
            ' The existing entry is overwritten rather than added again, because Hashtable.Add
            ' throws on a duplicate key.
            If PropertyBag.ContainsKey(GetConfiguratorIsSyncingWindowsetsFlagKey) = True Then
                PropertyBag(GetConfiguratorIsSyncingWindowsetsFlagKey) = IsSyncing
            Else
                PropertyBag.Add(GetConfiguratorIsSyncingWindowsetsFlagKey, IsSyncing)
            End If
        End If
    End Sub
    ''' <summary>
    '''  Get the key name to be used in the PropertyBag dictionary to store whether or not we are syncing windowsets
    ''' </summary>
    ''' <returns>a unique key name</returns>
    ''' <remarks>This is designed to be used with the PropertyBag dictionary.</remarks>
    Public Shared Function GetConfiguratorIsSyncingWindowsetsFlagKey() As String
        ' The setter and the reader both use this key, so changing it affects both sides
        ' together.
        Return "ConfiguratorIsSyncingWindowsets"
    End Function
    Public Shared Function IsConfigurationSyncingWindowsets(ByVal PropertyBag As Hashtable) As Boolean
        Dim IsSyncing As Boolean = False
        If PropertyBag IsNot Nothing Then
            ' A missing entry means not syncing. A stored value has to convert with CBool.
            If PropertyBag.ContainsKey(GetConfiguratorIsSyncingWindowsetsFlagKey) = True Then
                IsSyncing = CBool(PropertyBag.Item(GetConfiguratorIsSyncingWindowsetsFlagKey))
            End If
        End If

        Return IsSyncing
    End Function
    ''' <summary>
    ''' Close gaps between the end of one line component to beginning of next line component
    ''' </summary>
    ''' <param name="SourceADP">The ADP to be closed if necessary.</param>
    ''' <remarks>This should operate on a copy of the original ADP.
    ''' SourceADP is passed in by reference and modified to indicate any modifications made.</remarks>
    Public Shared Sub CloseShape(ByRef SourceADP As AAdvacnedDrawingParametric)
        Dim I As Integer
        Dim CurrentComponent As IComponent
        Dim PreviousComponent As IComponent
        If SourceADP IsNot Nothing Then


            ' Shapes already marked closed are left untouched.
            If SourceADP.IsClosedShape = False Then
                'The shape is not closed. Close it.
                For I = 0 To SourceADP.Components.Count - 1
                    'This should close any gaps between the end of one line component and the start of another line grip.
                    CurrentComponent = SourceADP.Components(I)
                    If I = 0 Then
                        ' The first component is paired with the last one so the gap that
                        ' closes the loop is handled too. A single component is paired with
                        ' itself, and an empty list does nothing.
                        PreviousComponent = SourceADP.Components(SourceADP.Components.Count - 1)
                    Else
                        PreviousComponent = SourceADP.Components(I - 1)
                    End If
                    CloseComponentGap(CurrentComponent, PreviousComponent)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    '''  Close all gaps between the SourceComponent and the PreviousComponent
    ''' </summary>
    ''' <param name="CurrentComponent">The component to be modified as necessary.</param>
    ''' <param name="PreviousComponent">The component associated with the end point of CurrentComponent.</param>
    ''' <remarks>Both CurrentComponent and PreviousComponent are passed in by reference as they can be modified by this method if necessary.</remarks>
    Public Shared Sub CloseComponentGap(ByRef CurrentComponent As IComponent, ByRef PreviousComponent As IComponent)
        Dim IntersectionPoints As List(Of PointD)
        If (CurrentComponent IsNot Nothing) AndAlso (PreviousComponent IsNot Nothing) Then
            IntersectionPoints = CurrentComponent.GetIntersectionPoints(PreviousComponent)
            Dim CurrentComponentPointExtremity As LinePointLocation
            Dim PreviousComponentPointExtremity As LinePointLocation
            For Each pt As PointD In IntersectionPoints
                ' The defaults are reset for each point. FindClosestPoint overwrites them, and
                ' returns True whenever the component is not null.
                CurrentComponentPointExtremity = LinePointLocation.StartPoint
                PreviousComponentPointExtremity = LinePointLocation.EndPoint
                ' Each intersection point moves the nearer end of both components onto it.
                ' When there are several points, the later ones override the moves made by
                ' earlier ones.
                If FindClosestPoint(CurrentComponent, pt, CurrentComponentPointExtremity) AndAlso FindClosestPoint(PreviousComponent, pt, PreviousComponentPointExtremity) Then
                    Select Case CurrentComponentPointExtremity
                        Case LinePointLocation.StartPoint
                            CurrentComponent.UpdateStartPoint(pt)
                        Case LinePointLocation.EndPoint
                            CurrentComponent.UpdateEndPoint(pt)
                    End Select
                    Select Case PreviousComponentPointExtremity
                        Case LinePointLocation.StartPoint
                            PreviousComponent.UpdateStartPoint(pt)
                        Case LinePointLocation.EndPoint
                            PreviousComponent.UpdateEndPoint(pt)
                    End Select
                End If
            Next
        End If
    End Sub
    ''' <summary>
    '''  Determine whether the StartPoint or EndPoint of SourceComponent has the shortest
    '''  distance from SourcePoint. 
    ''' </summary>
    ''' <param name="SourceComponent">The component to be evaluated</param>
    ''' <param name="SourcePoint">Point to be evaluated</param>
    ''' <param name="SourcePointLocation">Line extremity where SourcePoint is closest with this line component</param>
    ''' <returns>Returns true if evaluation has been completed, otherwise false is returned.</returns>
    Public Shared Function FindClosestPoint(ByRef SourceComponent As IComponent,
                                          ByVal SourcePoint As PointD,
                                          ByRef SourcePointLocation As LinePointLocation) As Boolean
        Dim ReturnValue As Boolean = False
        If (SourceComponent IsNot Nothing) Then
            Dim StartPointDistance As Double
            Dim EndPointDistance As Double
            ' Distance is measured as |dx| + |dy| rather than a straight line. That is enough
            ' to choose the nearer end.
            StartPointDistance = Abs(SourceComponent.StartPoint.X - SourcePoint.X) + Abs(SourceComponent.StartPoint.Y - SourcePoint.Y)
            EndPointDistance = Abs(SourceComponent.EndPoint.X - SourcePoint.X) + Abs(SourceComponent.EndPoint.Y - SourcePoint.Y)
            ' On a tie the start point wins. For example, with start (0,0), end (4,0) and
            ' point (2,1), both distances are 3, so the result is StartPoint.
            If StartPointDistance <= EndPointDistance Then
                SourcePointLocation = LinePointLocation.StartPoint
            Else
                SourcePointLocation = LinePointLocation.EndPoint
            End If
            ReturnValue = True
        End If
        Return ReturnValue

    End Function


    ''' <summary>
    ''' Returns the DLO bounding box for the windowset of the source window.
    ''' </summary>
    ''' <param name="SourceWindow">Reference window</param>
    ''' <param name="DLOBoundingBox">The radius DLO bounding box</param>
    ''' <returns>Boolean. True, if a radius exists in the window set, else false.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBoundingBoxForRadiusDLO(ByVal SourceWindow As AWindow, ByRef DLOBoundingBox As RadiusDLOBoundingBoxProperties) As Boolean
        If SourceWindow IsNot Nothing Then
            Return GetBoundingBoxForRadiusDLO(SourceWindow.ParentWindowset, DLOBoundingBox)
        End If
    End Function

    ''' <summary>
    ''' Get DLO radius boundaries of the window set. 
    ''' </summary>
    ''' <param name="sourcewindowset">The source windowset, where the DLO radius is</param>
    ''' <returns>Boolean. True, if a radius exists in the window set, else false.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBoundingBoxForRadiusDLO(ByVal SourceWindowset As AWindowset, ByRef DLOBoundingBox As RadiusDLOBoundingBoxProperties) As Boolean
        Dim OutWindows As WindowList = Nothing
        If SourceWindowset IsNot Nothing Then
            ' PerWindowset is True, so this is the windowset's own window list. It is never
            ' Nothing, which means any non-null windowset returns True.
            OutWindows = GetDLORadiusWindowsInRow(SourceWindowset, SourceWindowset.ParentWindowGroup, True)
            If OutWindows IsNot Nothing Then
                GetBoundingBoxForRadiusDLO(OutWindows, DLOBoundingBox)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <param name="alSharedRadiusWindows">The windows sharing the DLO radius</param>
    ''' <returns>Boolean. True, if glass subunits with a simulated arc were found, else false.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBoundingBoxForRadiusDLO(ByVal alSharedRadiusWindows As WindowList, ByRef DLOBoundingBox As RadiusDLOBoundingBoxProperties) As Object
        Dim GlassSubunitsWithSimulatedArc As WindowList
        Dim modelWindow As AWindow
        Dim modelGlass As Glass

        If DLOBoundingBox Is Nothing Then
            DLOBoundingBox = New RadiusDLOBoundingBoxProperties
        End If

        If Not alSharedRadiusWindows Is Nothing Then
            DLOBoundingBox.SharedRadiusWindows = alSharedRadiusWindows
            GlassSubunitsWithSimulatedArc = Nothing
            GlassSubunitsWithSimulatedArc = CSSharedFunctions.FindGlassSubunitsWithSimulatedArc(alSharedRadiusWindows)
            ' FindGlassSubunitsWithSimulatedArc always returns a list, so any non-null window
            ' list gives True here, even when no glass is found.
            If Not GlassSubunitsWithSimulatedArc Is Nothing Then
                DLOBoundingBox.SharedGlassSubunits = GlassSubunitsWithSimulatedArc
                ' The box only grows from its current values. A box passed in with earlier
                ' extents is widened rather than reset.
                For Each modelWindow In GlassSubunitsWithSimulatedArc
                    For Each modelGlass In modelWindow.Glass
                        DLOBoundingBox.LeftMostX = Math.Min(DLOBoundingBox.LeftMostX, modelGlass.DOStartX)
                        ' Right and top edges are start plus size. For example, DOStartX 10
                        ' with DOWidth 24 gives a right edge of 34.
                        DLOBoundingBox.RightMostX = Math.Max(DLOBoundingBox.RightMostX, modelGlass.DOStartX + modelGlass.DOWidth)

                        DLOBoundingBox.BottomMostY = Math.Min(DLOBoundingBox.BottomMostY, modelGlass.DOStartY)
                        DLOBoundingBox.TopMostY = Math.Max(DLOBoundingBox.TopMostY, modelGlass.DOStartY + modelGlass.DOHeight)

                        DLOBoundingBox.SmallestDLOWidth = Math.Min(DLOBoundingBox.SmallestDLOWidth, modelGlass.DOWidth)
                    Next
                Next

                ' SharedDLOWidth is set only when the row has a shared radius. Otherwise it
                ' keeps its previous value.
                If RowHasSharedRadius(DLOBoundingBox.SharedRadiusWindows) Then
                    DLOBoundingBox.SharedDLOWidth = DLOBoundingBox.OverallWidth
                End If
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Take a list of windows and find every FixedLight subunit within them that has
    ''' a "Draw Simulated Arch" answer of "Yes" and has a radius dlo.
    ''' </summary>
    ''' <param name="alSharedRadiusWindows">The source windows.</param>
    ''' <returns>The WindowList that represents the list of fixed light subunits
    ''' that have a simulated arc.
    ''' Will return an empty list if no fixed light subunits with a simulated arc
    ''' are found.</returns>
    Public Shared Function FindGlassSubunitsWithSimulatedArc(ByVal alSharedRadiusWindows As WindowList) As WindowList
        Dim ReturnList As WindowList
        ReturnList = New WindowList
        For Each sW As AWindow In alSharedRadiusWindows
            ReturnList.AddRange(FindGlassSubunitsWithSimulatedArc(sW))
        Next
        Return ReturnList
    End Function
    Public Shared Function FindGlassSubunitsWithSimulatedArc(ByVal SourceWindow As AWindow) As WindowList

        Dim oW As AWindow
        Dim oQuestion As Question
        Dim ReturnList As WindowList

        ReturnList = New WindowList
        For Each oW In SourceWindow.SubUnits
            ' Fixed lights are collected but not searched further. Every other subunit is
            ' searched down its whole tree.
            If oW.SubUnitType = SubUnitTypes.amtFixedLight Then
                oQuestion = Nothing
                oQuestion = oW.QuestionGroups.FindQuestion("Draw Simulated Arch")
                If Not oQuestion Is Nothing AndAlso oQuestion.CurrentAnswer IsNot Nothing _
                    AndAlso oQuestion.CurrentAnswer.BackendName = "Yes" _
                    AndAlso WindowIsRadiusDLO(SourceWindow) Then
                    ReturnList.Add(oW)
                End If
            Else
                ReturnList.AddRange(FindGlassSubunitsWithSimulatedArc(oW))
            End If
        Next

        Return ReturnList
    End Function

    ''' <summary>
    ''' Takes a Window Row and figures out if it has a shared radius
    ''' </summary>
    ''' <param name="alRowWindows"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RowHasSharedRadius(ByVal SourceWindowset As AWindowset, ByVal alRowWindows As WindowList) As Boolean
        Return RowHasSharedRadius(alRowWindows)
    End Function

    Public Shared Function RowHasSharedRadius(ByVal alRowWindows As WindowList) As Boolean
        Dim dOverallDLORadialHeight As Dimension = Nothing
        Dim HasSharedRadius As Boolean = False
        If Not alRowWindows Is Nothing Then
            If alRowWindows.Count > 0 Then
                HasSharedRadius = True
                For Each wRowWindow As AWindow In alRowWindows
                    ' The first window with a shared radius ends the loop. An empty or null
                    ' list gives False.
                    HasSharedRadius = WindowHasSharedRadius(wRowWindow)
                    If HasSharedRadius Then Exit For
                Next
            End If
        End If

        Return HasSharedRadius
    End Function

    ''' <summary>
    ''' Determines whether the window, or one of its subunits, has a radius type
    ''' other than "Individual Radius".
    ''' </summary>
    ''' <param name="oWindow">The window to check.</param>
    ''' <returns>Return true if the window has shared radius, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Shared Function WindowHasSharedRadius(ByVal oWindow As AWindow) As Boolean
        Dim HasSharedRadius As Boolean = False
        Dim dRadiusType As Dimension = Nothing
        dRadiusType = oWindow.Dimensions("Radius Type")

        ' The subunits are searched only when this window has no Radius Type dimension. If the
        ' dimension exists but has no answer, the result is False.
        If dRadiusType Is Nothing Then
            For Each oSubWindow As AWindow In oWindow.SubUnits
                HasSharedRadius = WindowHasSharedRadius(oSubWindow)
                If HasSharedRadius Then Exit For
            Next
        ElseIf dRadiusType IsNot Nothing AndAlso dRadiusType.CurrentAnswer IsNot Nothing Then
            ' Any answer other than "Individual Radius" counts as shared.
            If dRadiusType.CurrentAnswer.BackendName = "Individual Radius" Then
                HasSharedRadius = False
            Else
                HasSharedRadius = True
            End If
        End If

        Return HasSharedRadius
    End Function

    ''' <summary>
    ''' This function returns the collection of DLO radial windows that this window is a part of (in a row).
    ''' </summary>
    ''' <param name="sourceWindow"></param>
    ''' <returns>A WindowList of the windows in a row with shared radius dlo.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDLORadiusWindowsInRow(ByVal sourceWindow As AWindow) As WindowList

        If Not sourceWindow Is Nothing AndAlso Not sourceWindow.ParentWindowset Is Nothing Then
            ' The default PerWindowset is True, so this returns the whole windowset's windows,
            ' and the group is not consulted.
            Return GetDLORadiusWindowsInRow(sourceWindow.ParentWindowset, sourceWindow.ParentWindowset.ParentWindowGroup)
        Else
            ' When there is no parent windowset, the window comes back as a one-item list.
            Dim MyReturnList As WindowList = New WindowList
            MyReturnList.Add(sourceWindow)
            Return MyReturnList
        End If

    End Function
    ''' <summary>
    ''' This function returns the collection of DLO radial windows that this window is a part of (in a row).
    ''' </summary>
    ''' <param name="sourcewindowset"></param>
    ''' <returns>A WindowList of the windows in a row with shared radius dlo.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDLORadiusWindowsInRow(ByVal sourceWindowset As AWindowset, ByVal oWG As AWindowGroup, Optional ByVal PerWindowset As Boolean = True) As WindowList
        Dim WindowsRows As CSSharedFunctions.WindowRows
        Dim RowList As WindowList
        ' Windowset mode returns that windowset's windows directly. Row mode needs both the
        ' group and the windowset.
        If PerWindowset Then
            If Not sourceWindowset Is Nothing Then
                Return sourceWindowset.Windows
            End If
        Else
            If (oWG IsNot Nothing) AndAlso (sourceWindowset IsNot Nothing) Then
                WindowsRows = New CSSharedFunctions.WindowRows(oWG)
                For Each RowList In WindowsRows
                    For Each WN As AWindow In sourceWindowset.Windows
                        ' Row mode returns the first row that holds any window of this
                        ' windowset and also has a shared radius. When nothing fits, an empty
                        ' list is returned, never Nothing.
                        If RowList.Contains(WN) AndAlso RowHasSharedRadius(RowList) Then
                            Return RowList
                        End If
                    Next
                Next
            End If
        End If
        Return New WindowList
    End Function

    ''' <summary>
    ''' Checks to see if a window, or one of its subunits, uses a simulated arch radius in rectangle dlo.
    ''' </summary>
    ''' <param name="sourcewindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WindowIsRadiusDLO(ByVal sourcewindow As AWindow) As Boolean
        Dim RadiusDLO As Boolean = False
        Dim sQuestion As Question = Nothing
        sQuestion = sourcewindow.QuestionGroups.FindQuestion("Radius In Rectangle")
        If (sQuestion IsNot Nothing) AndAlso (sQuestion.CurrentAnswer IsNot Nothing) Then
            ' Both questions must be Yes on the same window. Otherwise the subunits are
            ' checked depth first, and the first match returns True.
            Select Case sQuestion.CurrentAnswer.BackendName
                Case "Yes"
                    sQuestion = sourcewindow.QuestionGroups.FindQuestion("Draw Simulated Arch")
                    If sQuestion IsNot Nothing _
                        AndAlso sQuestion.CurrentAnswer IsNot Nothing Then
                        Select Case sQuestion.CurrentAnswer.BackendName
                            Case "Yes"
                                Return True
                        End Select
                    End If
            End Select
        End If

        For Each SourceWindowsubunit As AWindow In sourcewindow.SubUnits
            RadiusDLO = WindowIsRadiusDLO(SourceWindowsubunit)
            If RadiusDLO Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Finds out if the window set is a radius dlo window set.
    ''' </summary>
    ''' <param name="sourcewindowset">The window set.</param>
    ''' <returns>Return true if radius dlo window set.</returns>
    ''' <remarks></remarks>
    Public Shared Function WindowsetIsRadiusDLO(ByVal sourcewindowset As AWindowset) As Boolean
        Dim oQuestion As Question
        oQuestion = Nothing
        ' This reads only the windowset layout question. The windows and subunits are not
        ' examined.
        oQuestion = sourcewindowset.LayoutQuestions.Item("Radius In Rectangle")
        If Not oQuestion Is Nothing AndAlso oQuestion.CurrentAnswer IsNot Nothing Then
            Select Case oQuestion.CurrentAnswer.BackendName
                Case "Yes"
                    Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the DLO shape based on the facing type of the overall DLO radius
    ''' </summary>
    ''' <param name="sourceWindowset"></param>
    ''' <returns>WindowTypes.ArchedDLO or WindowTypes.DLO, or WindowTypes.Unknown if no facing is answered</returns>
    ''' <remarks></remarks>
    Public Shared Function WindowsetDLOShape(ByVal sourceWindowset As AWindowset) As WindowTypes

        Dim dOverallDLORadialHeight As Dimension
        dOverallDLORadialHeight = Nothing

        dOverallDLORadialHeight = sourceWindowset.Dimensions("Overall DLO Radius Facing")

        If Not dOverallDLORadialHeight Is Nothing AndAlso _
            dOverallDLORadialHeight.CurrentAnswer IsNot Nothing Then
            ' A_Side and T_to_B facings are arched. Any other answered facing is a plain DLO,
            ' and no answer gives Unknown.
            Select Case dOverallDLORadialHeight.CurrentAnswer.BackendName
                Case WeltaRia.FacingTypes.A_Side.ToString, _
                    WeltaRia.FacingTypes.T_to_B.ToString
                    Return WindowTypes.ArchedDLO
                Case Else
                    Return WindowTypes.DLO
            End Select
        End If
        Return WindowTypes.Unknown
    End Function

    Public Shared Sub SetWindowDLODrop(ByVal sourceWindow As AWindow, ByVal DLODrop As Single, Optional ByVal bRunDimensionChangeLogic As Boolean = False)
        Dim dWindowsetDrop As Dimension = Nothing
        Dim PresetAnswer As Answer = Nothing
        Dim ShowCustomDropField As Boolean = False
        dWindowsetDrop = sourceWindow.Dimensions("Drop")
        If dWindowsetDrop IsNot Nothing Then
            ' Custom is set first so that it stays the answer when no preset matches the drop.
            dWindowsetDrop.CurrentAnswer = dWindowsetDrop.Answers("Custom")
            For Each PresetAnswer In dWindowsetDrop.Answers
                ' A preset matches only when its value is at or above DLODrop and less than
                ' 0.0000125 above it. For example, with DLODrop 12.5 a preset of 12.50001 is
                ' taken, but 12.49999 is not. The first preset that fits wins.
                If PresetAnswer.FloatValue - DLODrop >= 0 AndAlso PresetAnswer.FloatValue - DLODrop < 0.0000125 Then
                    dWindowsetDrop.CurrentAnswer = PresetAnswer
                    If bRunDimensionChangeLogic Then
                        sourceWindow.LibraryObject.BeforeWindowDimensionChangeLogic(dWindowsetDrop, dWindowsetDrop, sourceWindow)
                    End If
                    Exit For
                End If
            Next

            If dWindowsetDrop.CurrentAnswer IsNot Nothing AndAlso _
                dWindowsetDrop.CurrentAnswer.BackendName = "Custom" Then
                ShowCustomDropField = True
            End If

            dWindowsetDrop = sourceWindow.Dimensions("Custom Drop")
            If dWindowsetDrop IsNot Nothing Then
                ' The Custom Drop value is written only for a positive drop. Its visibility is
                ' always set, so a zero drop still hides or shows the field to match the Drop
                ' answer.
                If DLODrop > 0 Then
                    dWindowsetDrop.Value = DLODrop
                    If bRunDimensionChangeLogic Then
                        sourceWindow.LibraryObject.BeforeWindowDimensionChangeLogic(dWindowsetDrop, dWindowsetDrop, sourceWindow)
                    End If
                End If
                dWindowsetDrop.Visible = ShowCustomDropField
            End If
        Else
            ' When this window has no Drop dimension, every subunit is handled the same way.
            ' Each subunit that has its own Drop dimension gets the same drop.
            For Each subWindow As AWindow In sourceWindow.SubUnits
                SetWindowDLODrop(subWindow, DLODrop, bRunDimensionChangeLogic)
            Next
        End If
    End Sub

#End Region
#Region "Special Sorting"
    Public Class TestReportSort
        Implements IComparer(Of SizeRange)
        Private _SortOrder As RatingSortOrder
        Public Property SortOrder() As RatingSortOrder
            Get
                Return _SortOrder
            End Get
            Set(ByVal value As RatingSortOrder)
                _SortOrder = value
            End Set
        End Property
        Public Sub New()
            ' With no argument, the comparer sorts in descending order.
            Me.New(RatingSortOrder.DescendingSort)
        End Sub
        Public Sub New(ByVal SortOrder As RatingSortOrder)
            Me._SortOrder = SortOrder
        End Sub
        Public Function Compare(ByVal x As SizeRange, ByVal y As SizeRange) As Integer Implements System.Collections.Generic.IComparer(Of SizeRange).Compare

            'If at least one of them is null then do something intelligent.
            If x Is Nothing AndAlso y Is Nothing Then
                Return 0
            ElseIf x Is Nothing Then
                Return -1
            ElseIf y Is Nothing Then
                Return 1
            End If

            'We are now sure that the classes are valid.

            'First compare widths.
            Dim xWidth As Single = x.width
            Dim yWidth As Single = y.width

            'Sort by just height if SortByHeight is selected or the widths are equal.
            If (Me.SortOrder = RatingSortOrder.SortByHeight) OrElse (xWidth = yWidth) Then
                If x.Height > y.Height Then
                    Return 1
                ElseIf y.Height > x.Height Then
                    Return -1
                Else
                    Return 0
                End If
            Else
                'Sort by width.
                If xWidth > yWidth Then
                    If Me.SortOrder = RatingSortOrder.AscendingSort Then
                        Return 1
                    Else
                        Return -1
                    End If
                Else
                    If Me.SortOrder = RatingSortOrder.AscendingSort Then
                        Return -1
                    Else
                        Return 1
                    End If
                End If
            End If
        End Function
    End Class
    Partial Public Class MaxRatingProperties
        Public RatingRequirementGroupID As Integer
        Public MaxWidth As Single
        Public MaxHeight As Single
        Private _Requirements As RatingRuleRequirementCollection
        Public CertificationInfo As CSSharedFunctions.CertificationInfoProperties
        Public OverallRating As String
        Public NegativeDP As String
        Public PositiveDP As String
        Public Property Requirements As RatingRuleRequirementCollection
            Get
                ' The getter creates an empty collection on first read, so Requirements never
                ' returns Nothing unless Nothing is assigned.
                If _Requirements Is Nothing Then
                    _Requirements = New RatingRuleRequirementCollection
                End If
                Return _Requirements
            End Get
            Set(ByVal value As RatingRuleRequirementCollection)
                _Requirements = value
            End Set
        End Property
    End Class
#End Region
End Class
