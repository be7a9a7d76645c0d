Namespace Global.WeltaRia

    ''' <summary>
    ''' A parametric drawing (GothicEyebrow, TripleSlider...): the named parameters a PK library
    ''' sets, and the glass list it fills as it draws its layers.
    ''' </summary>
    Public Class Parametric
        Inherits AParametric

        Public Property glass As GlassList

        Protected m_AL As New Hashtable

        ''' <summary>Every value is kept as text in sB, a number also as f.</summary>
        Public Sub AddParameter(ByVal Name As String, ByVal Value As Object)
            Dim parameter As New ParametricParameter
            parameter.sB = CStr(Value)
            If IsNumeric(Value) Then parameter.f = CSng(Value)
            m_AL(Name) = parameter
        End Sub

        ''' <summary>Appends the drawing's layers to oALLayers and returns its loose primes; the generic parametric has none.</summary>
        Public Overridable Function DrawMeLayers(ByRef oALLayers As ArrayList) As ArrayList
            Return New ArrayList()
        End Function

    End Class

End Namespace
