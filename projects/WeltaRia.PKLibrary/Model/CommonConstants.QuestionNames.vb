' The question group and question backend names the PK libraries read through
' CommonConstants.QuestionNames, which no project holds; each is the name the libraries use
' elsewhere for that group or question.
Partial Public Class CommonConstants

    ''' <summary>
    ''' Sorted by question group: in each nested class, Section is the group's backend name and the
    ''' other constants are question names within that group, so a lookup pairs a Section with one
    ''' of its siblings.
    ''' </summary>
    Public Class QuestionNames

        Public Class Glass
            Public Const Section As String = "Glass"
            ''' <summary>
            ''' The question has the same backend name as its group, "Glass", so this and Section
            ''' hold equal values but fill different places in a lookup.
            ''' </summary>
            Public Const Glass As String = "Glass"
            Public Const GlassSize As String = "Glass Size"
            Public Const GlassSpacer As String = "Glass Spacer"
            Public Const GlassThickness As String = "Glass Thickness"
            Public Const GlassType As String = "Glass Type"
            Public Const GlazingBead As String = "Glazing Bead"
            Public Const CustomGlassSpacerApproval As String = "Custom Glass Spacer Approval"
            Public Const CustomGlassTypeApproval As String = "Custom Glass Type Approval"
            Public Const CustomGlazingBeadApproval As String = "Custom Glazing Bead Approval"
        End Class

        Public Class ItemInformation
            Public Const Section As String = "Item Information"
            Public Const PiecesofGlassRequired As String = "Number of Pieces of Glass Required"
        End Class

        Public Class Unit
            Public Const Section As String = "Unit"
            Public Const PanelStyle As String = "Panel Style"
            Public Const SashMaterial As String = "Sash Material"
            Public Const UnitPackage As String = "Unit Package"
            Public Const UnitType As String = "Unit Type"
        End Class

        Public Class ptac
            Public Const Section As String = "PTAC"
            ''' <summary>
            ''' Unlike the glass questions, this question's name starts with its group's name,
            ''' "PTAC".
            ''' </summary>
            Public Const Louver As String = "PTAC Louver"
        End Class

    End Class

End Class
