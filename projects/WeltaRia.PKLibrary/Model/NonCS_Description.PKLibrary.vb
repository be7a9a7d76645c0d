' What the description pieces read and no project declares: the library's data access as the
' application's, the keys of the overall and condition table rows, and a description's static text.
Partial Public Class NonCS_Description

    ''' <summary>
    ''' The library's data access as the application's (WeltaRia.Data's IAppDataAccess): the
    ''' descriptions read their attribute tables, lead times and folder through it.
    ''' </summary>
    Public Shadows ReadOnly Property DataAccess As WeltaRia.Data.IAppDataAccess
        Get
            Return CType(MyBase.DataAccess, WeltaRia.Data.IAppDataAccess)
        End Get
    End Property

    ' The first keys (Attr1) of the overall table's rows that name another description to build
    ' and the field the description is copied to, and the prefixes of the condition table's
    ' action rows for a section and for an item. No project gives their values: they are the
    ' constants' names, in the overall table's upper-case style.
    Protected Const FULL_DESC_ADDITIONAL_DESCRIPTION_TABLE_KEY As String = "ADDITIONALDESCRIPTION"
    Protected Const FULL_DESC_COPY_PARAMETERS_KEY As String = "COPYPARAMETERS"
    Protected Const PathDescActionSectionPrefix As String = "ACTIONSECTION"
    Protected Const PathDescActionItemSectionPrefix As String = "ACTIONITEM"

    Partial Class Description

        ''' <summary>
        ''' Adds the static text rows of the description's overall table (first key STATICTEXT for a
        ''' full description, HEADER for a partial one): each row's second key names the section,
        ''' its third key is the text and its value the text's order, as the overall table's other
        ''' rows give a section, an item and an order. A partial description's header section is
        ''' named "Header - " and the section.
        ''' </summary>
        Public Sub AddStaticText()
            If m_lstOverallTable Is Nothing Then Return
            Dim command As String = If(IsFullDescription, FULL_DESCRIPTION_STATIC_TEXT_COMMAND, PARTIAL_DESCRIPTION_STATIC_TEXT_COMMAND)
            For Each oRow As PKDataAccess.AttributeRecord In m_lstOverallTable.Where(Function(r) String.Equals(r.Attr1, command, StringComparison.OrdinalIgnoreCase)).ToList
                Dim order As Integer
                Dim textOrder As Nullable(Of Integer) = If(Int32.TryParse(oRow.AttrValue, order), order, New Nullable(Of Integer))
                Dim sectionName As String = If(IsFullDescription, oRow.Attr2, PARTIAL_DESCRIPTION_STATIC_TEXT_SECTION_PREFIX & oRow.Attr2)
                GetOrCreateSection(sectionName, sectionName, textOrder).AddStaticTextItem(oRow.Attr3, textOrder)
            Next
        End Sub

    End Class

End Class
