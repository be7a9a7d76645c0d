' Another version of members of NonCS_Description that its built pieces also hold: those are built, these are not (see README).
Partial Public Class NonCS_Description

    ''' <summary>
    ''' Every action name is joined with a comma between each pair and a comma at both ends, so each
    ''' entry, the first and last included, sits between two commas. A search for "," &amp; name
    ''' &amp; "," therefore matches a whole entry, never the tail or head of a longer one. Because
    ''' this is a Const, each part must itself be a constant string, and an action value that held a
    ''' comma would read as two entries.
    ''' </summary>
    Protected Const TABLE_ACTION_ALL_TABLE_ACTIONS As String = "," & _
                                                                TABLE_ACTION_CUSTOM_ACTION & "," & _
                                                                TABLE_ACTION_DISPLAY_TYPE & "," & _
                                                                TABLE_ACTION_ITEM_PREFIX & "," & _
                                                                TABLE_ACTION_ITEM_SUFFIX & "," & _
                                                                TABLE_ACTION_KEY_PREFIX & "," & _
                                                                TABLE_ACTION_KEY_SUFFIX & "," & _
                                                                TABLE_ACTION_KEY_VALUE_DISPLAY & "," & _
                                                                TABLE_ACTION_KEY_DISPLAY & "," & _
                                                                TABLE_ACTION_VALUE_DISPLAY & "," & _
                                                                TABLE_ACTION_ORDER & "," & _
                                                                TABLE_ACTION_VALUE_PREFIX & "," & _
                                                                TABLE_ACTION_VALUE_SUFFIX & "," & _
                                                                TABLE_ACTION_VISIBLE & "," & _
                                                                TABLE_ACTION_HEADER_VISIBLE & "," & _
                                                                TABLE_ACTION_HEADER_TEXT & "," & _
                                                                TABLE_ACTION_HEADER_CHARACTERS & "," & _
                                                                TABLE_ACTION_COMBINE_DUPLICATE_SEGMENTS & "," & _
                                                                TABLE_ACTION_SHOW_PREFIX_ON_SINGLE_SEGMENT & "," & _
                                                                TABLE_ACTION_LINE_FEEDS_BETWEEN_SEGMENTS & "," & _
                                                                TABLE_ACTION_SEGMENT_PREFIX & "," & _
                                                                TABLE_ACTION_TOKEN_REPLACEMENT & "," & _
                                                                TABLE_ACTION_DELIMITER & "," & _
                                                                TABLE_ACTION_END_OF_LINE & "," & _
                                                                TABLE_ACTION_SHOW_BLANK_VALUE & "," & _
                                                                TABLE_ACTION_REPORT_AS_DECIMAL & "," & _
                                                                TABLE_ACTION_ROUND_VALUES & "," & _
                                                                TABLE_ACTION_ROUNDING_TOLERANCE & "," & _
                                                                TABLE_ACTION_CONVERT_PARSABLE_TO_FRACTION & ","

    ''' <summary>
    ''' The doubled quote inside the literal is one double-quote character, so the suffix opens with
    ''' that mark and then a space; a number placed straight before it reads, for example, 1.5"
    ''' thick, with no space between the number and the mark.
    ''' </summary>
    Protected Const MULL_THICKNESS_SUFFIX As String = """ thick"

    ''' <summary>
    ''' Built the same way as the thickness suffix: 96 followed by it gives 96" length. Callers
    ''' supply only the number, since the mark and the space are already part of the text.
    ''' </summary>
    Protected Const MULL_LENGTH_SUFFIX As String = """ length"

End Class
