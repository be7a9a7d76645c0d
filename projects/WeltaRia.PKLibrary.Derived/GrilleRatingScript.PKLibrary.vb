' What the grille rating script (run by the WeltaRia PK library) calls and no given file holds, written from its callers.
Partial Public Class GrilleRatingScript

    ''' <summary>
    ''' The base grille patterns' IDs a pattern's parent pattern ID is compared with: the GPIs the
    ''' script maps to each base pattern (BaseGrillePatterns); Special, which no GPI maps, keeps its
    ''' base pattern's number.
    ''' </summary>
    Private Enum GrillePatternID
        None = 0
        Rectangle = 1
        Prairie = 2
        Ladder = 5
        Sunburst = 10
        Renaissance = 12
        Gothic = 13
        Special = 20
    End Enum

    ''' <summary>The GPI of the "None" grille pattern (the base pattern None is GPI 0).</summary>
    Private Function GetGrillePatternNoneID() As Integer
        Return GrillePatternID.None
    End Function

    ''' <summary>True for the grille application that puts no grilles on the unit ("None", GrillAppIndex.NOGA).</summary>
    Private Function GrilleAppIsNone(ByVal SourceGrilleApp As AGrilleApp) As Boolean
        Return SourceGrilleApp.GAI = GrillAppIndex.NOGA
    End Function

    ''' <summary>The unit's calculated NFRC values after its grilles are applied: no given file gives how they are calculated, so nothing changes.</summary>
    Private Sub UpdateCalculatedNFRCValues(ByVal SourceWindow As AWindow)
    End Sub

End Class

''' <summary>
''' WeltaRia's window question filtering, as the dimension logic runs it by name (its mull filtering
''' and forced mull breaks): the grille rating script, which holds those members.
''' </summary>
Public Class WindowQuestionFiltering
    Inherits GrilleRatingScript
End Class
