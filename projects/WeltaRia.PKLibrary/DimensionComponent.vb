''' <summary>
''' ADimention Component
''' </summary>
''' <remarks></remarks>
Public Class DimensionComponent
    Inherits ADimensionComponent

#Region "  Constructor  "

    ''' <summary>
    ''' A basic constructor
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Leaves TargetComponent as Nothing, so it must be set before DrawMe, which reads its
        ' start and end points.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' New dimension component
    ''' </summary>
    ''' <param name="NewTargetComponent">The component we are going to dimension</param>
    ''' <remarks></remarks>
    Sub New(ByVal NewTargetComponent As IComponent)
        ' Goes through the base property setter, so PropertyChanged is raised for
        ' TargetComponent.
        MyBase.New(NewTargetComponent)
    End Sub



#End Region


End Class
