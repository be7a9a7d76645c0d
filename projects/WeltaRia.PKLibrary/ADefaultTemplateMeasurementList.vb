''' <summary>
''' This fixes the element type of the generic base to ITemplateMeasurement, for lists that also
''' implement ITemplateMeasurementList.
''' </summary>
Public MustInherit Class ATemplateMeasurementList

    Inherits aTemplateMeasurementListBase(Of ITemplateMeasurement)

    Implements ITemplateMeasurementList

#Region "Constructor"

    Public Sub New()

        MyBase.New()

    End Sub

#End Region

End Class

''' <summary>
''' Represents a list of <see cref="ITemplateMeasurement">ITemplateMeasurement</see> objects
''' </summary>
''' <remarks>
''' </remarks>
Public Class TemplateMeasurementList

    Inherits aTemplateMeasurementList

#Region "Constructor"

    ''' <summary>
    ''' Initializes the list. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        MyBase.New()

    End Sub

#End Region

End Class

''' <summary>
''' A structure to define a component to be measured by a <see cref="ITemplateMeasurement">measurement</see> along with the anchor from which it should be measured.
''' </summary>
''' <remarks></remarks>
Public Structure ComponentMeasurementComponent

    ''' <summary>
    ''' The component to measure.
    ''' </summary>
    ''' <remarks></remarks>
    Public Component As IComponent

    ''' <summary>
    ''' The anchor from which to measure.
    ''' </summary>
    ''' <remarks></remarks>
    Public Anchor As ComponentMeasurementAnchors

    ''' <summary>
    ''' Initialize this structure with the specified values.
    ''' </summary>
    ''' <param name="NewComponent"></param>
    ''' <param name="NewAnchor"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewComponent As IComponent, ByVal NewAnchor As ComponentMeasurementAnchors)

        ' As a value type, each copy has its own Anchor, but Component still refers to the same
        ' component object.
        Me.Component = NewComponent
        Me.Anchor = NewAnchor

    End Sub

End Structure

''' <summary>
''' A structure to define a pair of measured to ignore.
''' </summary>
''' <remarks>This structure will most likely be refactored in PK3.</remarks>
Public Structure ComponentAnglePair

    ''' <summary>
    ''' The primary component.
    ''' </summary>
    ''' <remarks></remarks>
    Public PrimaryComponent As IComponent

    ''' <summary>
    ''' The secondary component.
    ''' </summary>
    ''' <remarks></remarks>
    Public SecondaryComponent As IComponent

    ''' <summary>
    ''' The anchor to use.
    ''' </summary>
    ''' <remarks></remarks>
    Public Anchor As ComponentAnglePairAnchors

    ''' <summary>
    ''' Initializes this object to the specified values.
    ''' </summary>
    ''' <param name="NewPrimaryComponent"></param>
    ''' <param name="NewSecondaryComponent"></param>
    ''' <param name="NewAnchor"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewPrimaryComponent As IComponent, ByVal NewSecondaryComponent As IComponent, ByVal NewAnchor As ComponentAnglePairAnchors)

        ' Primary and secondary are stored in the order given. Nothing here rejects Nothing or the
        ' same component in both places.
        Me.PrimaryComponent = NewPrimaryComponent
        Me.SecondaryComponent = NewSecondaryComponent
        Me.Anchor = NewAnchor

    End Sub

End Structure
