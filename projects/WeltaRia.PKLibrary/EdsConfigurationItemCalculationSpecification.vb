Imports WeltaRia.PKLibrary.ComponentLibrary

''' <summary>
''' Extends <see cref="aCalculationSpecification">aCalculationSpecification</see> to add settings used to assign component length for EDS (Entry Door System) ADP Item configuration.
''' </summary>
''' <remarks>
''' </remarks>
Public Class EdsConfigurationItemCalculationSpecification

    Inherits aCalculationSpecification

#Region "Private Members"

    ''' <summary>
    ''' Each setting starts as its own OffsetSettings. CopyFromExisting copies into these
    ''' instances rather than replacing them.
    ''' </summary>
    Private mPrefit As New OffsetSettings
    Private mNominalToActual As New OffsetSettings
    Private mCutDown As New OffsetSettings

#End Region

    '***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***
    'Note:  Be sure to update the CopyFromExisting and Clone methods to perserve
    'any new settings that might be added to the implementation of this interface.
    '***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***

#Region "Constructor"

    ''' <summary>
    ''' A constructor that specifes the assigned ADP.  This is done to reduce the likelihood of errors.
    ''' </summary>
    ''' <param name="NewAssignedADP"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)

        MyBase.New(NewAssignedADP)

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets/Sets the Prefit from the component length calcuation
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Prefit() As OffsetSettings
        Get
            Return mPrefit
        End Get
        Set(ByVal value As OffsetSettings)
            ' The setter replaces the instance, so a reference taken earlier from the getter
            ' no longer tracks this specification.
            mPrefit = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the nominal to actual offset logic from the component length calcuation
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Represents the amount rounded up to the first standard slab size that is greater than or equal to the specified size.
    ''' </remarks>
    Public Property NominalToStandardSlab() As OffsetSettings
        Get
            Return mNominalToActual
        End Get
        Set(ByVal value As OffsetSettings)
            mNominalToActual = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the cutdown from the component length calcuation
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CutDown() As OffsetSettings
        Get
            Return mCutDown
        End Get
        Set(ByVal value As OffsetSettings)
            mCutDown = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the NominalToActual offset logic based on the specification.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property NominalToSlab(ByVal includePrefit As Boolean) As OffsetSettings
        Get

            'Return Base + NominalToActual
            Dim os As OffsetSettings = mNominalToActual + mCutDown

            'Sub Out Prefit
            If includePrefit Then os -= mPrefit

            Return os

        End Get
    End Property

#End Region

    '***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***
    'Note:  Be sure to update the CopyFromExisting and Clone methods to perserve
    'any new settings that might be added to the implementation of this interface.
    '***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***NOTE***

#Region "Clone And Compare"

    Protected Overrides Function GetClonedInstance() As ACalculationSpecification

        ' Only an instance bound to the same AssignedADP is built here. Its offsets start as
        ' new OffsetSettings.
        Return New EdsConfigurationItemCalculationSpecification(AssignedADP)

    End Function

    ''' <summary>
    ''' When the source is another ACalculationSpecification type, only the base settings are
    ''' copied and the three offsets keep their values.
    ''' </summary>
    Public Overrides Sub CopyFromExisting(ByVal SourceObject As ACalculationSpecification)

        'call Base
        MyBase.CopyFromExisting(SourceObject)

        'Get a strongly typed reference to the Source Object
        Dim Source As EdsConfigurationItemCalculationSpecification = TryCast(SourceObject, EdsConfigurationItemCalculationSpecification)

        'Perserve all the new properties added by extension this implamentation of IComponentCalcSpec
        If Source IsNot Nothing Then

            'Call the CopyFromExisting on Settings
            mNominalToActual.CopyFromExisting(Source.NominalToStandardSlab)
            ' Values are copied into the existing objects, so references already handed out by
            ' the getters stay current.
            mPrefit.CopyFromExisting(Source.Prefit)
            mCutDown.CopyFromExisting(Source.CutDown)

        End If

    End Sub

#End Region

End Class
