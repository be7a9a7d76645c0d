' Members of BillOfMaterials_Wrapping (PK library 1028) that its pieces call and no project holds, written from their callers.

Partial Public Class BillOfMaterials_Wrapping

    ' The unit shapes and product configurations the casing and jamb rules name.
    Private Const gcRectangle As WindowTypes = WindowTypes.Rectangle
    Private Const gcArchTop As WindowTypes = WindowTypes.ARCHTOP
    Private Const gcArchTopPicture As WindowTypes = WindowTypes.ArchTopPicture
    Private Const gc45DegreeSeat As WindowTypes = WindowTypes.Seat45Degree
    Private Const gcDet As ProductConfigurations = ProductConfigurations.Det
    Private Const gcDetDet As ProductConfigurations = ProductConfigurations.DetDet

    ''' <summary>A debug build's stop in the steel mull rules: it breaks into an attached debugger.</summary>
    Private Sub DebugThis()
        If Debugger.IsAttached Then Debugger.Break()
    End Sub

    ''' <summary>
    ''' The wood exterior casing parts of the new logic (WoodAddExteriorCasingParts_RunNewLogic
    ''' chooses it). No project holds its rule, so in its plainest form it adds no parts.
    ''' </summary>
    Private Sub WoodAddExteriorCasingParts(ByVal common As AVSACommon)
    End Sub

End Class
