Imports System.Drawing

''' <summary>
''' Base for drawing elements built from child models. The child-walking defaults in this class
''' (components, connection points, drawing, translation, bounds) only take effect when the
''' reduced-script flag is set; otherwise a derived class supplies its own.
''' </summary>
Public MustInherit Class AEDMLElement
    Inherits AAdvacnedDrawingParametric
    Implements MiCAD.EDML.Interchange.IEDMLElement

    ''' <summary>
    ''' Both dictionaries are created here so a derived class can add points without a null
    ''' check. The other constructor chains to this one to get them too.
    ''' </summary>
    Public Sub New()
        ' define an empty ConnectionPoint directory 
        ' (set the empty directory by default for all components extending the AEDMLElement)
        oConnectionPoints = New Dictionary(Of String, PointD)
        oBaseConnectionPoints = New Dictionary(Of String, PointD)
    End Sub

    ''' <summary>
    ''' reducedScript decides whether the defaults below recurse into GetChildModels. The
    ''' parameterless constructor leaves it False.
    ''' </summary>
    Public Sub New(ByVal reducedScript As Boolean)
        ' MyClass.New runs this class's parameterless constructor, so the dictionaries exist
        ' before the flag is set.
        MyClass.New()
        'set reducedScript flag
        Me.m_bReducedScript = reducedScript

    End Sub

    ''' <summary>
    ''' Overridable, so a derived class may return a different dictionary; the helpers below
    ''' always read and write through this property.
    ''' </summary>
    Public Overridable Property ConnectionPoints() As Dictionary(Of String, PointD) Implements MiCAD.EDML.Interchange.IEDMLElement.ConnectionPoints
        Get
            Return oConnectionPoints
        End Get
        Set(ByVal Value As Dictionary(Of String, PointD))
            oConnectionPoints = Value
        End Set
    End Property

    Public Overridable Property BaseConnectionPoints() As Dictionary(Of String, PointD) Implements MiCAD.EDML.Interchange.IEDMLElement.BaseConnectionPoints
        Get
            Return oBaseConnectionPoints
        End Get
        Set(ByVal Value As Dictionary(Of String, PointD))
            oBaseConnectionPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' Empty defaults: an element exposes no EDML properties until a derived class overrides
    ''' these four members.
    ''' </summary>
    Public Overridable Function GetAllEDMLPropertyNames() As String() Implements MiCAD.EDML.Interchange.IEDMLElement.GetAllEDMLPropertyNames
        Return New String(-1) {}
    End Function

    Public Overridable Function GetPropertyValue(ByVal PropertyName As String) As String Implements MiCAD.EDML.Interchange.IEDMLElement.GetPropertyValue
        Return ""
    End Function

    Public Overridable Function SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As Object) As Boolean Implements MiCAD.EDML.Interchange.IEDMLElement.SetPropertyValue
        Return False
    End Function

    Public Overridable Function GetPropertyValueType(ByVal PropertyName As String) As Type Implements MiCAD.EDML.Interchange.IEDMLElement.GetPropertyValueType
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns transformed copies of this element's components, then each child's, with the
    ''' same SourceMatrix passed down recursively.
    ''' </summary>
    Public Overridable Function GetAllComponents(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of IComponent) Implements MiCAD.EDML.Interchange.IEDMLElement.GetAllComponents

        ' Without the reduced script the result is always an empty list, never Nothing.
        If Not m_bReducedScript Then
            Return New List(Of IComponent)
        Else
            ' If reduced model is set, get all components for all children and own components
            'otherwise return an empty list

            'Get components of this element
            Dim componentList As New List(Of IComponent)
            'add all components of this element into the list
            If Me.Components IsNot Nothing Then
                For Each oComponent As IComponent In Me.Components
                    componentList.Add(oComponent.GetTransformedComponent(SourceMatrix))
                Next
            End If

            'get all components of child elements
            Dim childModels As List(Of MiCAD.EDML.Interchange.IEDMLElement) = GetChildModels()
            If childModels IsNot Nothing Then
                For Each childModel As MiCAD.EDML.Interchange.IEDMLElement In childModels
                    If childModel IsNot Nothing Then
                        componentList.AddRange(childModel.GetAllComponents(SourceMatrix))
                    End If
                Next
            End If

            Return componentList
        End If

    End Function

    Public Overridable Function GetAllAnchorPoints(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of System.Collections.Generic.KeyValuePair(Of String, PointD)) Implements MiCAD.EDML.Interchange.IEDMLElement.GetAllAnchorPoints
        Return New List(Of KeyValuePair(Of String, PointD))
    End Function

    ''' <summary>
    ''' Collects this element's points, then the direct children's. Unlike GetAllComponents,
    ''' SourceMatrix is not applied and grandchildren are not reached.
    ''' </summary>
    Public Overridable Function GetAllConnectionPoints(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of System.Collections.Generic.KeyValuePair(Of String, PointD)) Implements MiCAD.EDML.Interchange.IEDMLElement.GetAllConnectionPoints

        If Not m_bReducedScript Then
            Return New List(Of KeyValuePair(Of String, PointD))
        Else
            ' If reduced model is set, get all connection points for all children and own connection points
            'otherwise return an empty list

            'Get ConnectionPoints of this element
            Dim connectionPointList As New List(Of KeyValuePair(Of String, PointD))

            'add all connection points of this element into the list
            For Each oKeyValuePair As KeyValuePair(Of String, PointD) In Me.ConnectionPoints
                ' Each point is copied into a new PointD, so editing the returned list leaves
                ' the element's dictionary unchanged.
                connectionPointList.Add(New KeyValuePair(Of String, PointD)(oKeyValuePair.Key, _
                                                                            New PointD(oKeyValuePair.Value.X, oKeyValuePair.Value.Y)))

            Next

            'get all connection points of child elements
            Dim childModels As List(Of MiCAD.EDML.Interchange.IEDMLElement) = GetChildModels()
            If childModels IsNot Nothing Then
                For Each childModel As MiCAD.EDML.Interchange.IEDMLElement In childModels
                    If childModel IsNot Nothing Then
                        ' Children must be AEDMLElement; any other IEDMLElement makes this
                        ' CType throw InvalidCastException.
                        For Each oKeyValuePair As KeyValuePair(Of String, PointD) In CType(childModel, AEDMLElement).ConnectionPoints
                            connectionPointList.Add(New KeyValuePair(Of String, PointD)(oKeyValuePair.Key, _
                                                                                        New PointD(oKeyValuePair.Value.X, oKeyValuePair.Value.Y)))

                        Next
                    End If
                Next
            End If

            Return connectionPointList
        End If

    End Function

    ''' <summary>
    ''' Defaults return Nothing; callers must handle Nothing unless a derived class overrides
    ''' these.
    ''' </summary>
    Public Overridable Function GetLeftMostChild() As AAdvacnedDrawingParametric
        Return Nothing
    End Function

    Public Overridable Function GetRightMostChild() As AAdvacnedDrawingParametric
        Return Nothing
    End Function

    ''' <summary>
    ''' Only calls the base; each derived model does its own property calculation after this
    ''' call.
    ''' </summary>
    Public Overrides Sub Recalculate()
        MyBase.Recalculate()
        'calculate all properties for this element
        'DOES NOTHING. Should be implemented in the derived classes for each EDML model
    End Sub

    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
    End Sub

    ''' <summary>
    ''' Nothing means "no children". Every caller here checks for Nothing and skips Nothing
    ''' entries in the list.
    ''' </summary>
    Public Overridable Function GetChildModels() As List(Of MiCAD.EDML.Interchange.IEDMLElement) Implements MiCAD.EDML.Interchange.IEDMLElement.GetChildModels
        Return Nothing
    End Function

    ''' <summary>
    ''' Own layers come from the base first, and each child's layers are appended after them.
    ''' The same oALLayers is passed to every child.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        'default implementation: if reduced model is set,
        'call DrawMeLayers for all children

        Dim returnArrayList As System.Collections.ArrayList = MyBase.DrawMeLayers(oALLayers)

        If m_bReducedScript Then 'if reduced model
            Dim childModels As List(Of MiCAD.EDML.Interchange.IEDMLElement) = GetChildModels()
            If childModels IsNot Nothing Then
                For Each childModel As MiCAD.EDML.Interchange.IEDMLElement In childModels
                    If childModel IsNot Nothing Then
                        returnArrayList.AddRange(CType(childModel, AEDMLElement).DrawMeLayers(oALLayers))
                    End If
                Next
            End If
        End If

        Return returnArrayList

    End Function

    ''' <summary>
    ''' The base moves this element; with the reduced script each child is moved by the same
    ''' reference/destination pair.
    ''' </summary>
    Public Overrides Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
        MyBase.Translate(ReferencePoint, DestinationPoint)

        'default implementation: if reduced model is set,
        'call Translate for all children

        If m_bReducedScript Then 'if reduced model
            Dim childModels As List(Of MiCAD.EDML.Interchange.IEDMLElement) = GetChildModels()
            If childModels IsNot Nothing Then
                For Each childModel As MiCAD.EDML.Interchange.IEDMLElement In childModels
                    If childModel IsNot Nothing Then
                        CType(childModel, AEDMLElement).Translate(ReferencePoint, DestinationPoint)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' With the reduced script, the bounds are rebuilt as the box around all children after
    ''' each child recomputes its own. Example: one child spans X 0..10 and another 5..20, so
    ''' StartX = 0 and Width = 20.
    ''' </summary>
    Public Overrides Sub RecalcuatePropertiesFromComponents()
        MyBase.RecalcuatePropertiesFromComponents()

        'default implementation: if reduced model is set,
        'call RecalcuatePropertiesFromComponents for all children

        If m_bReducedScript Then
            Dim childModels As List(Of MiCAD.EDML.Interchange.IEDMLElement) = GetChildModels()
            If childModels IsNot Nothing Then
                ' create temp variables to calaculate StartX, StartY, Width and Height
                Dim oxmin As Double = Double.MaxValue
                ' Starting at the extreme values lets the first child always replace them.
                ' With an empty list or only Nothing entries, StartX/StartY stay at
                ' Double.MaxValue and Width/Height become negative infinity.
                Dim oYmin As Double = Double.MaxValue
                Dim oXMax As Double = Double.MinValue
                Dim oYMax As Double = Double.MinValue
                ' loop through all children to calculate the min and max for the StartX,StartY,EndX, Endy 
                For Each childModel As MiCAD.EDML.Interchange.IEDMLElement In childModels
                    If childModel IsNot Nothing Then
                        ' The child must refresh first, or its StartX/EndX would be stale.
                        CType(childModel, AEDMLElement).RecalcuatePropertiesFromComponents()
                        'calculate startx
                        If CType(childModel, AEDMLElement).StartX < oxmin Then oxmin = CType(childModel, AEDMLElement).StartX
                        'calculate starty
                        If CType(childModel, AEDMLElement).StartY < oYmin Then oYmin = CType(childModel, AEDMLElement).StartY
                        'calculate EndX
                        Dim EndX As Double = CType(childModel, AEDMLElement).EndX
                        If EndX > oXMax Then oXMax = EndX
                        'calculate Endy
                        Dim EndY As Double = CType(childModel, AEDMLElement).EndY
                        If EndY > oYMax Then oYMax = EndY
                    End If
                Next
                ' assign the new values for the StartX, StartY, Width and Height
                Me.StartX = oxmin
                Me.StartY = oYmin
                Me.Width = oXMax - oxmin
                Me.Height = oYMax - oYmin
            End If
        End If
       
    End Sub

#Region " Recalculation Of Child Models "

    'methods implementing the recalculation of child models

    ''' <summary>
    ''' recalculates the child model and mirors, flips and/or rotates it, if necessary
    ''' </summary>
    ''' <param name="childModel">the model to be recalculated</param>
    ''' <param name="id">the id of the model (used to be prepended to each coponent ID and base/connection point name</param>
    ''' <param name="mirror">true if mirroring necessary, false otherwise</param>
    ''' <param name="flip">true if flipping necessary, false otherwise</param>
    ''' <param name="rotate">true if rotation necessary, false otherwise</param>
    ''' <param name="rotationAngle">rotation angle</param>
    Protected Sub RecalculateChildModel(ByVal childModel As AEDMLElement, ByVal id As String, _
                                        ByVal mirror As Boolean, ByVal flip As Boolean, _
                                        ByVal rotate As Boolean, ByVal rotationAngle As Single)
        ' Steps run in this order: recalculate, prefix names, mirror/flip, then rotate.
        ' Rotation pivots on the child's StartX/StartY.
        If childModel Is Nothing Then Exit Sub

        'recalculate the model
        childModel.Recalculate()

        'add id as prefix to each component and connection point name
        PrependChildModelID(childModel, id)

        'if necessary, mirror and flip the child model
        If mirror Or flip Then MirrorFlipChildModel(childModel, mirror, flip)

        'if necessary, rotate the child model
        If rotate Then RotateChildModel(childModel, rotationAngle)

    End Sub
    ''' <summary>
    ''' Prefixes id plus a space to every component ID and every base/connection point key.
    ''' Example: id "L" turns point "top" into "L top".
    ''' </summary>
    Private Sub PrependChildModelID(ByVal childModel As AEDMLElement, ByVal id As String)
        'id to be prepended to all components and connection points
        Dim oId As Object = id & " "

        'add id as prefix to all components and connection points of the model
        For Each oComponent As IComponent In childModel.Components
            oComponent.ID = oId + oComponent.ID
        Next

        'create new temporary connection point dictionary
        Dim oTempDictionary As New Dictionary(Of String, PointD)

        ' The keys are rebuilt through a temporary dictionary because a Dictionary cannot be
        ' changed while it is being enumerated.
        For Each oEntry As KeyValuePair(Of String, PointD) In childModel.BaseConnectionPoints
            oTempDictionary(oId + oEntry.Key) = oEntry.Value
        Next

        ' The existing dictionary is cleared and refilled rather than replaced, so any other
        ' holder of the same instance sees the new keys.
        childModel.BaseConnectionPoints.Clear()
        For Each oEntry As KeyValuePair(Of String, PointD) In oTempDictionary
            childModel.BaseConnectionPoints.Add(oEntry.Key, oEntry.Value)
        Next

        ' The temporary dictionary is reused for the connection points, so it must be emptied
        ' first.
        oTempDictionary.Clear()

        For Each oEntry As KeyValuePair(Of String, PointD) In childModel.ConnectionPoints
            oTempDictionary(oId + oEntry.Key) = oEntry.Value
        Next
        childModel.ConnectionPoints.Clear()
        For Each oEntry As KeyValuePair(Of String, PointD) In oTempDictionary
            childModel.ConnectionPoints.Add(oEntry.Key, oEntry.Value)
        Next
        
    End Sub

    ''' <summary>
    ''' Mirror reflects X (x' = -x + dx) and flip reflects Y, composed into one matrix.
    ''' </summary>
    Private Sub MirrorFlipChildModel(ByVal childModel As AEDMLElement, ByVal mirror As Boolean, ByVal flip As Boolean)
        'create transformation matrix
        Dim oMatrix As New System.Drawing.Drawing2D.Matrix
        'apply matrix
        If mirror Then
            'translate into points of origin
            oMatrix.Multiply(New Drawing2D.Matrix(-1, 0, 0, 1, CType(childModel.StartX + (childModel.Width / 1), Single), 0))
        End If
        If flip Then
            'translate into points of origin
            oMatrix.Multiply(New System.Drawing.Drawing2D.Matrix(1, 0, 0, -1, 0, CType(childModel.StartY + (childModel.Height / 2), Single)))
        End If

        'apply matrix to model
        Dim flipMatForComp As Boolean
        ' True only for exactly one reflection, which reverses drawing direction; two
        ' reflections equal a 180° turn and keep the orientation.
        If (mirror And Not flip) Or (flip And Not mirror) Then
            flipMatForComp = True
        Else
            flipMatForComp = False
        End If

        ApplyMatrixToModel(childModel, oMatrix, flipMatForComp)
    End Sub

    ''' <summary>
    ''' Matrix.RotateAt takes degrees, and the pivot is the child's StartX/StartY converted to
    ''' Single.
    ''' </summary>
    Private Sub RotateChildModel(ByVal childModel As AEDMLElement, ByVal angle As Single)
        'create transformation matrix
        Dim oMatrix As New System.Drawing.Drawing2D.Matrix
        oMatrix.RotateAt(angle, New PointF(CType(childModel.StartX, Single), CType(childModel.StartY, Single)))

        'apply matrix to model
        ApplyMatrixToModel(childModel, oMatrix, False)
    End Sub

    ''' <summary>
    ''' Replaces the components and connection points with transformed ones; other properties of
    ''' the model are not touched here.
    ''' </summary>
    Private Sub ApplyMatrixToModel(ByVal childModel As AEDMLElement, ByVal matrix As Drawing2D.Matrix, ByVal flipMatrixForComponents As Boolean)
        'create a new temporary component list and a new conection point dictionary
        Dim oTemporaryComponentList As New List(Of IComponent)

        'apply matrix onto the model's components
        For Each oComponent As IComponent In childModel.Components
            ' The flag is handed to each component's own transform so it can account for a
            ' reversed orientation.
            oTemporaryComponentList.Add(oComponent.GetTransformedComponent(matrix, flipMatrixForComponents))
        Next
        'reassign the list to the model
        childModel.Components.Clear()
        childModel.Components.AddRange(oTemporaryComponentList)

        'apply matrix onto the model's connection points
        Dim oTemporaryDictionary As New Dictionary(Of String, PointD)

        ' Points pass through PointF here, so their coordinates are held at Single precision
        ' after the transform.
        For Each oEntry As KeyValuePair(Of String, PointD) In childModel.ConnectionPoints
            'create a temporary pointF array
            Dim oPointFarray() As PointF = {oEntry.Value.GeneratePointF}
            'apply the matrix onto the pointF array
            matrix.TransformPoints(oPointFarray)
            'add the point into the temporary dictionary
            oTemporaryDictionary(oEntry.Key) = New PointD(oPointFarray(0))
        Next
        'reassign the dictionary to the model
        childModel.ConnectionPoints.Clear()
        For Each oKvp As KeyValuePair(Of String, PointD) In oTemporaryDictionary
            childModel.ConnectionPoints.Add(oKvp.Key, oKvp.Value)
        Next
    End Sub

    'method to connect the recalculated child models through their connection points
    Protected Sub ConnectChildModels(ByVal modelA As AEDMLElement, ByVal modelB As AEDMLElement, _
                                     ByVal modelAPointID As String, ByVal modelBPointID As String, ByVal rotateModelB As Boolean, ByVal rotationAngle As Single)

        ' Only modelB moves; modelA is left as it is.
        If modelA Is Nothing OrElse modelB Is Nothing Then Exit Sub

        'shift modelB so that the points are on the same position
        Dim modelA_xPos As Single = modelA.ConnectionPoints(modelAPointID).X
        ' Both point IDs must exist in the ConnectionPoints, or the indexer throws
        ' KeyNotFoundException.
        Dim modelB_xPos As Single = modelB.ConnectionPoints(modelBPointID).X
        Dim modelA_yPos As Single = modelA.ConnectionPoints(modelAPointID).Y
        Dim modelB_yPos As Single = modelB.ConnectionPoints(modelBPointID).Y

        'create new matrix
        Dim oMatrix As New Drawing2D.Matrix

        ' Example: A's point at (10,5) and B's at (2,1) give a shift of (8,4).
        oMatrix.Translate(modelA_xPos - modelB_xPos, modelA_yPos - modelB_yPos)
        If rotateModelB Then
            ' RotateAt prepends, so points are rotated about B's point first and then shifted.
            ' B's point therefore lands exactly on A's point whatever the angle.
            oMatrix.RotateAt(rotationAngle, New PointF(modelB_xPos, modelB_yPos))
        End If

        ApplyMatrixToModel(modelB, oMatrix, False)

    End Sub

#End Region

#Region " Creating Components "

    ''' <summary>
    ''' Each Add helper appends a component and then sets the ID on the last item, so the ID
    ''' always lands on the component just added.
    ''' </summary>
    Protected Sub AddLineSE(ByVal identifier As String, ByVal lineStartX As Double, ByVal lineStartY As Double, ByVal lineEndX As Double, ByVal lineEndY As Double)
        Components.Add(New LineComponent(New PointD(lineStartX, lineStartY), New PointD(lineEndX, lineEndY), False))
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    Protected Sub AddLineSE(ByVal identifier As String, ByVal lineStartX As Double, ByVal lineStartY As Double, ByVal lineEndX As Double, ByVal lineEndY As Double, ByVal color As Integer)
        Components.Add(New LineComponent(New PointD(lineStartX, lineStartY), New PointD(lineEndX, lineEndY), color, False))
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    Protected Sub AddArcRCSE(ByVal identifier As String, ByVal arcRadius As Double, ByVal arcCenterX As Double, ByVal arcCenterY As Double, ByVal arcStartAngle As Double, ByVal arcEndAngle As Double)
        Components.Add(New RadiusComponent(arcRadius, New PointD(arcCenterX, arcCenterY), arcStartAngle, arcEndAngle))
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    Protected Sub AddArcRCSE(ByVal identifier As String, ByVal arcRadius As Double, ByVal arcCenterX As Double, ByVal arcCenterY As Double, ByVal arcStartAngle As Double, ByVal arcEndAngle As Double, ByVal color As Integer)
        Components.Add(New RadiusComponent(arcRadius, New PointD(arcCenterX, arcCenterY), arcStartAngle, arcEndAngle, color))
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    ''' <summary>
    ''' A region is a container: follow with AddRLineSE/AddRArcRCSE to fill it.
    ''' </summary>
    Protected Sub AddRegion(ByVal identifier As String)
        Components.Add(New RegionComponent)
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    Protected Sub AddRegion(ByVal identifier As String, ByVal color As Integer)
        Components.Add(New RegionComponent)
        ' Color.FromArgb(Integer) reads alpha from the high byte, so &HFF0000 gives a fully
        ' transparent red.
        CType(Components.Item(Components.Count - 1), RegionComponent).FillColor = Drawing.Color.FromArgb(color)
        Components.Item(Components.Count - 1).ID = identifier
    End Sub

    ''' <summary>
    ''' Adds to the last component, which must be a RegionComponent: call AddRegion first or the
    ''' cast fails.
    ''' </summary>
    Protected Sub AddRLineSE(ByVal identifier As String, ByVal lineStartX As Double, ByVal lineStartY As Double, ByVal lineEndX As Double, ByVal lineEndY As Double)
        With CType(Components.Item(Components.Count - 1), RegionComponent)
            .Components.Add(New LineComponent(New PointD(lineStartX, lineStartY), New PointD(lineEndX, lineEndY), False))
            .Components.Item(.Components.Count - 1).ID = identifier
        End With
    End Sub

    ''' <summary>
    ''' Same precondition as AddRLineSE: the last component must be a RegionComponent.
    ''' </summary>
    Protected Sub AddRArcRCSE(ByVal identifier As String, ByVal arcRadius As Double, ByVal arcCenterX As Double, ByVal arcCenterY As Double, ByVal arcStartAngle As Double, ByVal arcEndAngle As Double)
        With CType(Components.Item(Components.Count - 1), RegionComponent)
            .Components.Add(New RadiusComponent(arcRadius, New PointD(arcCenterX, arcCenterY), arcStartAngle, arcEndAngle))
            .Components.Item(.Components.Count - 1).ID = identifier
        End With
    End Sub

    Protected Sub AddText(ByVal identifier As String, ByVal startX As Double, ByVal startY As Double, ByVal text As String, ByVal angle As Double, ByVal size As Double)
        ' CType to Integer rounds half to even: an angle of 44.5 becomes 44 and 45.5 becomes
        ' 46.
        Components.Add(New TextComponent(New PointD(startX, startY), text, CType(angle, Integer), CType(size, Single)))
        Components.Item(Components.Count - 1).ID = identifier
        CType(Components.Item(Components.Count - 1), TextComponent).KeepColorWhenSelected = True
    End Sub

    Protected Sub AddText(ByVal identifier As String, ByVal startX As Double, ByVal startY As Double, ByVal text As String, ByVal angle As Double, ByVal size As Double, ByVal color As Integer)
        Components.Add(New TextComponent(New PointD(startX, startY), text, CType(angle, Integer), CType(size, Single), color))
        Components.Item(Components.Count - 1).ID = identifier
        CType(Components.Item(Components.Count - 1), TextComponent).KeepColorWhenSelected = True
    End Sub

#End Region

#Region " Class Variables "

    'hashtable concerning the connection points
    Private oConnectionPoints, oBaseConnectionPoints As Dictionary(Of String, PointD)
    'this flag shows if the reduced model is used
    Private m_bReducedScript As Boolean

#End Region

End Class
