''' <summary>
''' A placeholder that pairs a component with the alignment option used during recalculation.
''' </summary>
Public MustInherit Class ADimensioningTemplateComponent

    Implements IDimensioningTemplateComponent

#Region "Private Members"

    'Private Members to hold Property values and to support events
    Private oComponent As IComponent = Nothing
    ''' <summary>
    ''' ModifyStartEnd applies whenever the parameterless constructor is used and no option is set
    ''' afterwards.
    ''' </summary>
    Private oAlignmentOption As ComponentAlignmentOptions = ComponentAlignmentOptions.ModifyStartEnd

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates the placeholder. This constructor implementation sets default values. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' Creates the placeholder. This constructor implementation applies the specified values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewComponent As IComponent, ByVal NewAlignmentOption As ComponentAlignmentOptions)

        'Call constructor.
        Me.New()

        'Set properties
        Me.Component = NewComponent
        ' Both values go through the property setters, so the unchanged-value checks apply here
        ' too.
        Me.AlignmentOption = NewAlignmentOption

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets/Sets the Component reference
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Component() As IComponent Implements IDimensioningTemplateComponent.Component
        Get
            Return oComponent
        End Get
        Set(ByVal Value As IComponent)
            ' This compares references, not Equals. A distinct but equal component still replaces
            ' the stored one.
            If Not (oComponent Is Value) Then
                'Property has changed
                oComponent = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The alignment option used during recalculation.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AlignmentOption() As ComponentAlignmentOptions Implements IDimensioningTemplateComponent.AlignmentOption
        Get
            Return oAlignmentOption
        End Get
        Set(ByVal Value As ComponentAlignmentOptions)
            If oAlignmentOption <> Value Then

                'Property changed
                oAlignmentOption = Value

            End If
        End Set
    End Property

#End Region

End Class

''' <summary>
''' A class to link a <see cref="IDimensioningTemplateComponent">IDimensioningTemplateComponent</see> with a recalculation priority number.
''' </summary>
''' <remarks></remarks>
Public Class DimensioningTemplateComponent

    Inherits ADimensioningTemplateComponent

#Region "Constructors"

    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' This passes both values to the base constructor. There is no extra state at this level.
    ''' </summary>
    Public Sub New(ByVal NewComponent As IComponent, ByVal NewAlignmentOption As ComponentAlignmentOptions)

        MyBase.New(NewComponent, NewAlignmentOption)

    End Sub

#End Region

End Class
