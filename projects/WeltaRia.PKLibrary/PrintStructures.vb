' Declares print-related types: drawing proportion kinds, a text row describing one unit's
' options, and the reasons a bill of materials is generated.
Imports TormeVex

Public Enum DrawingProportionTypes
    Bottom_Frame_Proportion
    Left_Frame_Proportion
    Flanker_Frame_Proportion
End Enum

''' <summary>
''' Every field is a public String, so sizes such as FrameWidth are held as text.
''' </summary>
Public Structure RowDescription
    Dim Description As String
    Dim Name As String
    Dim UnitType As String
    Dim FrameWidth As String
    Dim FrameHeight As String
    Dim Jamb As String
    Dim Casing As String
    Dim Facing As String
    Dim InCasing As String
    Dim NailingFin As String
    Dim DoorStyle As String
    Dim JambMaterial As String
    Dim Swing As String
    Dim Operation As String
    Dim GlassType As String
    Dim Hardware As String
    Dim Screen As String
    Dim ExteriorFinish As String
    Dim InteriorFinish As String
    Dim GrilleColor As String
    Dim GrilleType As String
    Dim GrilleLayout As String
    Dim GrillePattern As String
    Dim StackType As String
End Structure

''' <summary>
''' BOM is 0 and Pricing is 1.
''' </summary>
Public Enum ReasonsForBOMGeneration
    BOM
    Pricing
End Enum
