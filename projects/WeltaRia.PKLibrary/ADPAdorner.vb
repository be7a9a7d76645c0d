' Defines two abstract bases over the drawing parametric. The first is an adorner that references
' the parametric it decorates and orders itself just above it; its clone path yields Nothing
' unless a subclass supplies an instance. The second is a container base that adds a
' child-conformance flag and whose Clone always throws.
Option Explicit On
Option Strict On
Option Infer Off

Public MustInherit Class AADPAdorner
    Inherits AAdvacnedDrawingParametric
    Implements IADPAdorner

#Region " Private Members "

    ''' <summary>
    ''' This parametric is only referenced, not owned: Dispose drops the reference without disposing
    ''' it.
    ''' </summary>
    Private oAdorningADP As AAdvacnedDrawingParametric = Nothing

#End Region

#Region " Constructors "

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.new()
        Me.oAdorningADP = NewAdorningADP
    End Sub

#End Region

#Region " IDisposeable Methods "

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Me.oAdorningADP = Nothing
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property AdorningADP() As AAdvacnedDrawingParametric
        Get
            Return oAdorningADP
        End Get
    End Property

#End Region

#Region " Friend Methods "

#Region " IOS Methods "

    ''' <summary>
    ''' Returning Nothing makes Clone below return Nothing unless a subclass overrides this.
    ''' </summary>
    Protected Overloads Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return Nothing
    End Function

#End Region

#End Region

    ''' <summary>
    ''' An adorned order of 4 gives 5. At Integer.MaxValue the same value is returned, because
    ''' adding 1 would overflow. Assignments are ignored, and AdorningADP must be set or the getter
    ''' throws.
    ''' </summary>
    Public Overrides Property DrawOrder() As Integer
        Get
            'Translate to a number greater than the ADP being Adorned
            If Me.AdorningADP.DrawOrder < Integer.MaxValue Then
                Return Me.AdorningADP.DrawOrder + 1
            Else
                Return Me.AdorningADP.DrawOrder
            End If
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

#Region " Cloning "

    Public Shadows Function Clone() As AADPAdorner
        ' DirectCast throws if an override of GetClonedInstance returns something that is not an
        ' adorner.
        Dim AdornerClone As AADPAdorner = DirectCast(Me.GetClonedInstance, AADPAdorner)
        If Not AdornerClone Is Nothing Then
            AdornerClone.CopyFromExisting(Me)
        End If
        Return AdornerClone
    End Function

#End Region

End Class

Public MustInherit Class AContainerParametric
    Inherits AAdvacnedDrawingParametric

#Region " Properties "

    Private bForceChildConform As Boolean = True
    Public Property ForceChildConform() As Boolean
        Get
            Return bForceChildConform
        End Get
        Set(ByVal value As Boolean)
            ' The change notification is raised on every assignment, even when the value is
            ' unchanged.
            bForceChildConform = value
            Me.OnPropertyChanged("ForceChildConform")
        End Set
    End Property

    Public Overrides ReadOnly Property IsContainerParametric() As Object
        Get
            Return True
        End Get
    End Property

#End Region

#Region " Methods "

    Public Overloads Sub CopyFromExisting(ByVal SourceObject As AContainerParametric)
        MyBase.CopyFromExisting(SourceObject)
        Me.ForceChildConform = SourceObject.ForceChildConform
    End Sub

    Public Overloads Function Clone() As AContainerParametric
        ' This always throws, so copies must be made through a concrete subclass's Clone.
        Throw New System.Exception("Cannot Clone Abstract Class ""AContainerParametric""")
    End Function

#End Region

End Class
