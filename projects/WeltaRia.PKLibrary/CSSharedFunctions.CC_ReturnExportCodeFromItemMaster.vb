' Works out an export code and description for a window line, returned as "code|description". It
' takes a part number from the stand-alone component or by-part-number question, then reads Field1
' and Category for that part from the item master. A Field1 value of the form "(code) text" is
' parsed directly. Any other non-empty Field1 is replaced by a fixed code chosen from the category
' and, for hardware, the door type.
Imports System.Net.Mail
Imports System.Data.SqlClient
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
    Public Shared Function CC_ReturnExportCodeFromItemMaster(ByVal Window As WeltaRia.Window)

        ' These four door flags are only used to choose between the door and window hardware
        ' codes.
        Dim bIsExtDoor As Boolean = CC_IsExteriorDoor(Window)
        Dim bIsSlidDoor As Boolean = CC_IsSlidingDoor(Window)
        Dim bIsINTDoor As Boolean = CC_IsInteriorDoor(Window)
        Dim bIsLiftandSlide As Boolean = CC_IsLiftandSlide(Window)

        Dim bIsComponentParts As Boolean = CC_IsStandAloneComponentParts(Window)
        Dim dtCACode As DataTable
        Dim dtMaterial As DataTable
        Dim strCACodeDesc As String
        Dim strCACode As String
        Dim strMaterial As String
        Dim vSplit() As String
        Dim strCategory As String
        Dim strPartNo As String = ""
        strCACodeDesc = ""
        strCategory = ""
        strCACode = ""
        strMaterial = ""

        'selected stand alone component part
        If bIsComponentParts = True Then
            If Window.QuestionGroups.Item("Component Parts") IsNot Nothing Then
                If Window.QuestionGroups.Item("Component Parts").Questions.Item("Part Number") IsNot Nothing Then
                    strPartNo = Window.QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue
                End If
            End If

        End If
        'selected part number 
        Dim bIsByPartNo As Boolean = CC_IsByPartNumber(Window)
        ' This check runs after the component-parts one, so its part number wins when both apply.
        If bIsByPartNo = True Then
            If Window.QuestionGroups.Item("Part") IsNot Nothing Then
                If Window.QuestionGroups.Item("Part").Questions.Item("Part Number") IsNot Nothing Then
                    strPartNo = Window.QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue
                End If
            End If
        End If
        dtCACode = BOM_GetFieldsFromItemMasters(Window.LibraryObject, strPartNo, New String() {"Field1"})
        If dtCACode IsNot Nothing Then
            ' If several rows come back, the last row's value is kept.
            For Each row As DataRow In dtCACode.Rows
                If row IsNot Nothing Then
                    'retrieve cacode with its description
                    If row.Item("Field1") IsNot Nothing Then
                        strCACodeDesc = row.Item("Field1").ToString
                    End If

                End If
            Next
        End If
        dtMaterial = BOM_GetFieldsFromItemMasters(Window.LibraryObject, strPartNo, New String() {"Category"})
        If dtMaterial IsNot Nothing Then
            For Each row As DataRow In dtMaterial.Rows
                If row IsNot Nothing Then
                    'retrieve category field value
                    If row.Item("Category") IsNot Nothing Then
                        strCategory = row.Item("Category").ToString
                    End If

                End If
            Next
        End If
        'default code based on category
        If strCACodeDesc <> "" Then

            If strCACodeDesc.StartsWith("(") = True Then
                ' For example, "(4409.10.05.00) moulded wood" splits into "(4409.10.05.00" and "
                ' moulded wood". Trimming and proper-casing then give "4409.10.05.00|Moulded
                ' Wood".
                vSplit = Split(strCACodeDesc, ")")

                ' UBound is above zero only when a ")" was found. Otherwise both parts stay empty
                ' and the result becomes "|".
                If UBound(vSplit) > 0 Then
                    If vSplit(0).StartsWith("(") Then
                        strCACode = vSplit(0).TrimStart("("c)
                    End If


                End If
                If UBound(vSplit) >= 1 Then
                    strMaterial = StrConv(vSplit(1).Trim(), VbStrConv.ProperCase)
                End If
                strCACodeDesc = strCACode & "|" & strMaterial
            Else

                ' The category checks run in order, so a later match overwrites an earlier one; a
                ' category containing both "Wood" and "Aluminum" gets the aluminum code. If no
                ' check matches, the raw Field1 text is returned unchanged.
                If strCategory.Contains("Wood") Then
                    strCACodeDesc = "4409.10.05.00|Moulded Wood Parts"
                End If
                If strCategory.Contains("Aluminum") Then
                    strCACodeDesc = "7610.90.00.80|Aluminum Door Extrusions"
                End If
                If strCategory.Contains("Hardware Parts") Or strCategory.Contains("Non-bulk issue purchased parts") Then
                    ' Door products get the door hardware code; all others get the window hardware code.
                    If bIsExtDoor = True Or bIsSlidDoor = True Or bIsINTDoor = True Or bIsLiftandSlide = True Then
                        strCACodeDesc = "8302.41.60.15|Door Hardware"
                    Else
                        strCACodeDesc = "8302.41.60.80|Window Hardware"

                    End If

                End If
            End If

        End If

        ' An empty Field1 skips all of the category defaults above, so it always ends in the empty
        ' return.
        If strCACodeDesc <> "" Then

            Return strCACodeDesc
        End If
        Return ""
    End Function

End Class
