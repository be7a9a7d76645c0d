''' <summary>
''' This inherits List(Of T), so all list operations are available. The interface only adds ToArray.
''' </summary>
Public MustInherit Class ATemplateConstraintListBase(Of T As ITemplateConstraint)

    Inherits List(Of T)

    Implements ITemplateConstraintListBase(Of T)

#Region "Constructor"

    Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' List(Of T).ToArray returns a new array, so changes to it do not affect the list.
    ''' </summary>
    Public Overloads Function ToArray() As T() Implements ITemplateConstraintListBase(Of T).ToArray
        Return MyBase.ToArray
    End Function

#End Region

End Class
''' <summary>
''' This fixes the element type to ITemplateConstraint.
''' </summary>
Public MustInherit Class ATemplateConstraintList

    Inherits ATemplateConstraintListBase(Of ITemplateConstraint)

    Implements ITemplateConstraintList

#Region "Constructor"

    Public Sub New()

        MyBase.New()

    End Sub

#End Region

End Class

''' <summary>
''' Represents a list of <see cref="ITemplateConstraint">ITemplateConstraint</see> objects
''' </summary>
''' <remarks>
''' </remarks>
Public Class TemplateConstraintList

    Inherits aTemplateConstraintList

#Region "Constructor"

    ''' <summary>
    ''' Creates the object This constructor implementation creates an empty list.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        MyBase.New()

    End Sub


#End Region

End Class
