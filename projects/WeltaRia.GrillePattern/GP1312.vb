' Sets the Renaissance joinery choices for this grille pattern: after the base class fills in the
' joinery info, it picks the tri-corner construction and corner spoke intersection from the
' Grilleapp.GAI value, then marks the custom specification valid.
Imports WW = WeltaRia
Public Class GP1312
    Inherits RenaissanceBasePattern

    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As WW.AWindow, ByVal SourceGlass As WW.Glass, ByRef JoineryI As JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        ' CType needs the passed object to be a JoineryInfoRenaissance, or it throws
        ' InvalidCastException; JoineryIR refers to that same object, so changes below reach the
        ' caller.
        Dim JoineryIR As JoineryInfoRenaissance = CType(JoineryI, JoineryInfoRenaissance)

        ' Kept for any unlisted GAI value (Case Else), with the spoke intersection left as the
        ' base call set it.
        JoineryIR.TriCornerType = TriCornerConstruction.CornerIsBlock

        Select Case Grilleapp.GAI
            Case 5
                JoineryIR.TriCornerType = TriCornerConstruction.MeetTriCornerInCenter
                JoineryIR.CornerSpokeIntersection = CornerSpokeIntersectionType.SpokeIsMiter
            Case 10
                JoineryIR.TriCornerType = TriCornerConstruction.TriCornerBacksToRailGap
                JoineryIR.CornerSpokeIntersection = CornerSpokeIntersectionType.SpokeIsFishMouth
            Case 15
                JoineryIR.TriCornerType = TriCornerConstruction.MeetTriCornerInCenter
                JoineryIR.CornerSpokeIntersection = CornerSpokeIntersectionType.SpokeIsMiter
            Case 20
                JoineryIR.TriCornerType = TriCornerConstruction.MeetCornerAtCenterWithoutBlock
                JoineryIR.CornerSpokeIntersection = CornerSpokeIntersectionType.SpokeIsMiter
                JoineryIR.CornerSpokeIntersection = CornerSpokeIntersectionType.SpokeIsFishMouth

            Case Else
        End Select

        ' Set for every GAI value, unlisted ones included.
        JoineryI.CustomSpecifyValid = True

    End Sub

End Class
