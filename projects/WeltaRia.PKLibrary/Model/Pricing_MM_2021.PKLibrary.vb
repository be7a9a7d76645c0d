' What the 2021 pricing calls and no project holds, written from its callers.
Partial Public Class Pricing_MM_2021

    ''' <summary>The pricing's data layer: the class itself, whose data access prices its attributes, as its sibling pricing classes read it.</summary>
    Private ReadOnly Property DataLayer As AVSAObject
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' A unit's wood species price for one of its parts (its stops, sash, glazing bead, extension
    ''' jamb... material, named by AttributeName). No project gives its rules: in its plainest form
    ''' it prices nothing (0).
    ''' </summary>
    Private Function SpeciesNonFingerJointPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal AttributeName As String) As Single
        Return 0
    End Function

    ''' <summary>A glass component's price (named by ComponentName). No project gives its rules: in its plainest form it prices nothing (0).</summary>
    Private Function GlassPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal ComponentName As String) As Single
        Return 0
    End Function

End Class
