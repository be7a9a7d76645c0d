' Stand-in for the quoting program's window group (not rebuilt): the hooks that a product's
' window group class (WeltaRia.VSAWindowGroup.WindowGroup) overrides. The program's own
' drawing, mulling, limitation, bill of materials and description logic is not here.
Namespace Global.WeltaRia

    Public Class WindowGroup
        Inherits AWindowGroup

        ''' <summary>The limitations the program's own checks found for this group.</summary>
        Public ReadOnly Property InclusionLimitations As New LimitationList

        ''' <summary>The program's own drawing is not here: an empty drawing.</summary>
        Public Overrides Function GetPrimeContainers() As ArrayList
            Return New ArrayList
        End Function

        Public Overridable Function GetAvailableDrawings() As DrawingSectionList
            Return New DrawingSectionList
        End Function

        ''' <summary>Whether the mull may join the wrapping; the program itself sets no bar.</summary>
        Protected Overridable Function MullSplitsWrapping(ByVal mull As Mull, ByVal LookAtWrapUnitSeparately As Boolean) As Boolean
            Return True
        End Function

        Public Overridable Function CalcCustomInclusionLimitations() As LimitationList
            Dim list As New LimitationList
            list.AddRange(InclusionLimitations)
            Return list
        End Function

        Public Overridable Sub CalculateBOM()
        End Sub

        Public Overridable Sub GenerateDescription()
        End Sub

    End Class

End Namespace
