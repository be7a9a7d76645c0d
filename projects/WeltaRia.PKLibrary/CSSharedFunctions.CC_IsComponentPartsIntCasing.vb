#Region "Imports"

Imports WeltaRia

#End Region

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' This filter rule is True when the top-level unit is ordered as interior casing, by component
    ''' part type, by replacement part type, or by the lineal interior casing rule.
    ''' </summary>
    Public Overloads Shared Function CC_IsComponentPartsIntCasing(ByVal oWindow As Window) As Boolean
        '	F084-RCA-00201 Repairs and Casing Add "INTERIOR CASING ADD" > "Interior Stops/Interior Casing" THEN "Interior Casing/Accessories"
        '	F084-RCA-00202 Repairs and Casing Add "INTERIOR CASING FULL" > "Interior Casing Only" THEN "Interior Casing/Accessories"
        '	F084-RCA-00203 Repairs and Casing Add "INTERIOR CASING ADD" > "Interior Casing Only" THEN "Interior Casing/Accessories"
        ' MODIFICATION HISTROY:
        ' 08/25/2006 Done with the changes for STARS requirement F085.1-REP-00160
        '	 Replace Unit Update ("LINEAL INTERIOR CASING S/A", "Linneal Interior Casing") 
        '	Component Parts,  
        '	Component Part Type 
        '	="Interior Casing/Accessories" Then "Interior Casing/Accessories"
        ' 10/05/2006 Added Linear Interior Casing part as per requirement F083.1-STR 00180 
        If Not oWindow Is Nothing Then
            ' Every later path only sets True, so this is the result when no answer matches. A
            ' Nothing window skips the block and returns the Boolean default, False.
            CC_IsComponentPartsIntCasing = False

            Dim oTopWin As Window
            oTopWin = oWindow
            ' Answers are always read from the root window, so every window under the same unit
            ' gets the same result from this rule.
            Do While Not (oTopWin.ParentWindow Is Nothing)
                ' CType throws InvalidCastException if any parent is not a Window, so every
                ' ancestor must be a Window for the climb to finish.
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim bIsLinealIntCasing As Boolean = CSSharedFunctions.CC_IsLinealInteriorCasing(oTopWin)

            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                ' Only the component part type gets this second read, passing False, and only when
                ' the first read was empty on a component parts order. The replacement part type
                ' keeps its first value.
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            'If(Get Question Current Back End Value ("Unit", "Component Part Type") = "Interior Casing/Accessories") Or (Get Question Current Back End Value ("Unit", "Replacement Component Part Type") = "Interior Casing/Accessories") OR (CC_IsLinealInteriorCasing)
            If (sCompPartType = "Interior Casing/Accessories") Or (sRepComponentPartsType = "Interior Casing/Accessories") Or (bIsLinealIntCasing) Then
                CC_IsComponentPartsIntCasing = True
            End If
        End If

    End Function

    ''' <summary>
    ''' This is the same pattern as interior casing, matching "Extension Jambs" or the lineal
    ''' extension jambs rule.
    ''' </summary>
    Public Overloads Shared Function CC_IsComponentPartsExtensionJambs(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsExtensionJambs = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim bIsLinealExtensionJambs As Boolean = CSSharedFunctions.CC_IsLinealExtensionJambs(oTopWin)

            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            If (sCompPartType = "Extension Jambs") Or (sRepComponentPartsType = "Extension Jambs") Or (bIsLinealExtensionJambs) Then
                CC_IsComponentPartsExtensionJambs = True
            End If
        End If
    End Function

    ''' <summary>
    ''' This is the same pattern as interior casing, matching "Weatherstrip" or the lineal
    ''' weatherstrip rule.
    ''' </summary>
    Public Overloads Shared Function CC_IsComponentPartsWeatherstrip(ByVal oWindow As Window) As Boolean


        If Not oWindow Is Nothing Then
            CC_IsComponentPartsWeatherstrip = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsLinealWeather As Boolean = CSSharedFunctions.CC_IsLinealWeatherstrip(oTopWin)
            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If


            If (sCompPartType = "Weatherstrip") Or (sRepComponentPartsType = "Weatherstrip") Or (bIsLinealWeather) Then
                CC_IsComponentPartsWeatherstrip = True
            End If
        End If

    End Function


    ' 09/12/2007 Changes: Added new filter function with check setting only for new replacement component type (VB)
    Public Overloads Shared Function CC_IsComponentPartsWeatherstripService(ByVal oWindow As Window) As Boolean

        ' MODIFICATION HISTROY:
        ' Updating for replacement changes; 1/5/2006
        ' 4/1/2008 Copied from the filter library for JIRA ALL-2997
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsWeatherstripService = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsLinealWeather As Boolean = CSSharedFunctions.CC_IsLinealWeatherstrip(oTopWin)
            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)

            ' Only the replacement part type decides this service rule. The component part type is
            ' never read here.
            If (sRepComponentPartsType = "Weatherstrip") Then
                CC_IsComponentPartsWeatherstripService = True
            End If
        End If

    End Function

    Public Overloads Shared Function CC_IsComponentPartsGlazingBead(ByVal oWindow As Window) As Boolean
        ' 1/10/2008 Done with the changes for STARS requirement F086-REP-00156, which says:
        '   F086-REP-00156	Replace Unit	Update	Replacement Component Part Type in ("GLAZING BEAD", "Glazing Bead")	"Glazing Bead"
        '   Since this may have been moved from the other folder, I connected to that filter's record in AWS without restrictions, updated the record such that it does not restrict on Order Process Type, then saved this change in the library so that it gets propagated out to all users
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsGlazingBead = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsLinealGlazingBead As Boolean = CSSharedFunctions.CC_IsLinealGlazingBead(oTopWin)
            Dim bIsComponentPart As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)
            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)
            Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsComponentPart = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            'If Component Parts Service Only AND Get Question Current Back End Value ("Unit", "Component Part Type") = "Glazing Bead" 
            '   Then True 
            ' Else If Not Component Parts Service Only AND Get Question Current Back End Value 
            '   ("Replacement Component Part Type") = "Glazing Bead" Then True  
            If Not bIsFieldService And sCompPartType = "Glazing Bead" Then
                CC_IsComponentPartsGlazingBead = True
            ElseIf bIsFieldService And sRepComponentPartType = "Glazing Bead" Then
                CC_IsComponentPartsGlazingBead = True
            ElseIf bIsLinealGlazingBead = True Then
                CC_IsComponentPartsGlazingBead = True
            End If
        End If
    End Function


    Public Overloads Shared Function CC_IsComponentPartsSaddle(ByVal oWindow As Window) As Boolean
        ' 02/29/2008 Changes: (JIRA ALL-2997) Added new filter;;
        '   F127-REP-00101 Component Parts	"Saddle Only"	Component Part Type	Yes	All	All		No	Secondary Jamb		
        '   F127-REP-00102 Replace Component Part	"Saddle Only"	Replacement Component Part Typ	Yes	All	All		Yes	Secondary Jamb		
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsSaddle = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            ' Unlike the other rules, the replacement part type is read here with False on the
            ' first read. There is no second read of it.
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", False, "")
            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)
            Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(oTopWin)
            Dim bIsCompPart As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompPart = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            ' This uses the same field service split as glazing bead, but it has no lineal
            ' fallback. With neither branch matching, the result stays False.
            If bIsFieldService = False And sCompPartType = "Saddle Only" Then
                CC_IsComponentPartsSaddle = True
            ElseIf bIsFieldService = True And sRepComponentPartType = "Saddle Only" Then
                CC_IsComponentPartsSaddle = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Frame components has no lineal rule, so only the two answers can make it True.
    ''' </summary>
    Public Overloads Shared Function CC_IsComponentPartsFrameComponents(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsFrameComponents = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            If (sCompPartType = "Frame Components") Or (sRepComponentPartsType = "Frame Components") Then
                CC_IsComponentPartsFrameComponents = True
            End If
        End If

    End Function

    ' 8/10/2006 Changed to handle change to Replacement Unit UPDATE format
    Public Overloads Shared Function CC_IsComponentPartsFrameComponentsService(ByVal oWindow As Window) As Boolean
        ' MODIFICATION HISTROY:
        ' Updating for replacement changes; 1/5/2006

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsFrameComponentsService = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)

            'In case of component parts
            If sRepComponentPartsType = "" And bIsCompPartsService = True Then
                sRepComponentPartsType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", False, "")
            End If


            If (sRepComponentPartsType = "Frame Components") Then
                CC_IsComponentPartsFrameComponentsService = True
            End If
        End If
    End Function

    ' 4/20/2004 Changed for the change in JR requirements 
    Public Overloads Shared Function CC_IsComponentPartsSashComponents(ByVal oWindow As Window) As Boolean
        ' 8/10/2006 Changed to handle change to Replacement Unit UPDATE format
        ' 03/06/2012 Updating;
        '   	- remove repeated lines

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsSashComponents = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            ' The two answers are compared against different values. The component answer must be
            ' "Sash Components" and the replacement answer must be "Sash Only", so "Sash
            ' Components" as a replacement answer does not match here.
            If (sCompPartType = "Sash Components") Or (sRepComponentPartsType = "Sash Only") Then
                CC_IsComponentPartsSashComponents = True
            End If
        End If

    End Function

    Public Overloads Shared Function CC_IsComponentPartsSashComponentsService(ByVal oWindow As Window) As Boolean
        ' 8/10/2006 Changed to handle change to Replacement Unit UPDATE format
        ' 03/06/2012 Updating;
        '   	- fix bug, needs to be run on oTopWin but uses oWindow for bIsCompPartsService

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsSashComponentsService = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)

            If sRepComponentPartsType = "" And bIsCompPartsService = True Then
                sRepComponentPartsType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", False, "")
            End If

            ' The service rule matches "Sash Components" on the replacement answer, which is not
            ' the value the non-service rule uses for that answer.
            If (sRepComponentPartsType = "Sash Components") Then
                CC_IsComponentPartsSashComponentsService = True
            End If
        End If

    End Function

    ' Added as requested in call 5193 on 11-Sep-06
    Public Overloads Shared Function CC_IsComponentPartsCompleteKit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            ' This rule is True only for an exact "Yes". An empty or any other answer gives False,
            ' and no part type is checked.
            Dim sAns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Complete Kit (include screws, etc)", True, "")
            If (sAns = "Yes") Then
                CC_IsComponentPartsCompleteKit = True
            Else
                CC_IsComponentPartsCompleteKit = False
            End If
        Else
            ' This function sets False explicitly on a Nothing window, where the sibling rules
            ' rely on the default.
            CC_IsComponentPartsCompleteKit = False
        End If
    End Function

    ' Begin Check if Stops or Operator Cover (Cost Code & Template Filters) ****************************
    Public Overloads Shared Function CC_IsComponentPartsStops(ByVal oWindow As Window) As Boolean
        ' 9/11/2006 As requested in call 5193, changed item_no to which_piece.
        '   MODIFICATION HISTROY:
        ' 10/16/2007
        '   Reply: 
        '       It is designed because customer want to provide both component replacement and field time and material service at the same time. 
        '       When come to field part only, it doesn't matter what kind of part number it is. It is the service they are going to provide.

        '-	Replace (11P5633000,11P5632800,11P5633000,11P5633100,11P5633100,11P5633200,11P5633200) Component Parts = “STOPS” Return True 
        '-	Replace (11P5633000,11P5633100,11P5633200,11P5632800) Field Replacement = “STOPS/OPERATOR COVER” StopsCriteria 
        '-	Replace Component Parts = “STOPS” Return True 
        '-	Replace (11P5633400,11P5633500,11P5633600,11P5633700) Component Parts (for 60 series) = “STOPS/OPERATOR COVER” And Item No not "Complete Set" OR “SILL” and StopsCriteria
        '-	Replace (11P5633400,11P5633500,11P5633600,11P5633700) Field Replacement = “STOPS/OPERATOR COVER” And Item No not "Complete Set" OR “SILL” and StopsCriteria
        '-	Replace (11P5633000,11P5633100,11P5633200) Component Parts ="STOPS/OPERATOR COVER" And Item No ="Sill" Return StopsCriteria
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsStops = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sWhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", True, "")
            Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Hinging", True, "")
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsVenting As Boolean = CSSharedFunctions.CC_IsAnyCSAWVenting(oWindow)

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
                ' Which Piece is re-read with False only inside the component parts fallback, and
                ' only when its first read came back empty.
                If sWhichPiece = "" Then
                    sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", False, "")
                End If
            End If

            ' Plain Stops on either answer is True whatever piece is chosen, so Which Piece only
            ' matters for the combined Stops/Operator Cover type.
            If (sCompPartType = "Stops" Or sRepComponentPartType = "Stops") Then
                CC_IsComponentPartsStops = True
            ElseIf (sCompPartType = "Stops/Operator Cover") Or (sRepComponentPartType = "Stops/Operator Cover") Then
                For Each oWin As AWindow In oWindow.ParentWindowset.Windows
                    If sWhichPiece = "" Then
                        sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", False, "")
                    End If
                    If (sWhichPiece = "Head") Or (sWhichPiece = "Left") Or (sWhichPiece = "Right") Or (sWhichPiece = "Radius Piece Only") Then
                        Return True
                    End If
                    If sWhichPiece = "Complete Set" Then
                        Return True
                    End If
                    If sWhichPiece = "Sill" Then
                        Return True
                    End If
                Next
            End If
        End If
    End Function

    Public Overloads Shared Function CC_IsComponentPartsStopsNeedGlassOption(ByVal oWindow As Window) As Boolean
        ' Begin Criteria
        If Not oWindow Is Nothing Then
            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            ' This rule is True only when the root meets both the stops rule and the direct set
            ' rule. The stops rule climbs again from the root, which changes nothing.
            If CSSharedFunctions.CC_IsComponentPartsStops(oTopWin) AndAlso CSSharedFunctions.CC_IsDirectSet(oTopWin) Then
                Return True
            End If
        End If

        ' Reached for a Nothing window or when either check fails.
        Return False
        ' End Criteria
    End Function

    Public Overloads Shared Function CC_IsComponentPartsOperatorCover(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            CC_IsComponentPartsOperatorCover = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sWhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", True, "")
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")
            Dim bIsVenting As Boolean = CSSharedFunctions.CC_IsAnyCSAWVenting(oTopWin)

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
                If sWhichPiece = "" Then
                    sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", False, "")
                End If
            End If

            ' Operator Cover on either answer is enough, with no piece or venting check. Exit
            ' Function keeps the True already set.
            If (sCompPartType = "Operator Cover") Or (sRepComponentPartType = "Operator Cover") Then
                CC_IsComponentPartsOperatorCover = True
                Exit Function
            End If
            ' For the combined type, only Complete Set or Sill counts, and only on a venting unit.
            ' Head, Left, Right and Radius pieces never make this rule True, although they do
            ' satisfy the stops rule.
            If (sCompPartType = "Stops/Operator Cover") Or (sRepComponentPartType = "Stops/Operator Cover") Then
                For Each oWin As AWindow In oWindow.ParentWindowset.Windows
                    If sWhichPiece = "" Then
                        sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Which Piece", False, "")
                    End If
                    ' Complete Set and Sill on a venting unit make both this rule and the stops
                    ' rule True for the same order.
                    If (sWhichPiece = "Complete Set") And bIsVenting Then
                        CC_IsComponentPartsOperatorCover = True
                        Exit Function
                    ElseIf (sWhichPiece = "Sill") And bIsVenting Then
                        CC_IsComponentPartsOperatorCover = True
                        Exit Function
                    End If
                Next
            End If
        End If
    End Function


    ''' <summary>
    ''' The combined type on either answer is enough, and no piece or venting check is made.
    ''' </summary>
    Public Overloads Shared Function CC_IsComponentPartsStopsOperatorCover(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsStopsOperatorCover = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(oTopWin)

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            If (sCompPartType = "Stops/Operator Cover") Or (sRepComponentPartType = "Stops/Operator Cover") Then
                CC_IsComponentPartsStopsOperatorCover = True
                Exit Function
            End If
        End If
    End Function

    Public Overloads Shared Function CC_IsComponentPartsStopsOperatorCoverService(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsStopsOperatorCoverService = False

            Dim oTopWin As Window
            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = CType(oTopWin.ParentWindow, Window)
            Loop
            Dim sRepComponentPartsType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompPartsService As Boolean = CSSharedFunctions.CC_IsComponentPartsService(oTopWin)

            'In case of component parts
            If sRepComponentPartsType = "" And bIsCompPartsService = True Then
                sRepComponentPartsType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", False, "")
            End If

            ' Only the replacement answer counts for this service rule.
            If (sRepComponentPartsType = "Stops/Operator Cover") Then
                CC_IsComponentPartsStopsOperatorCoverService = True
                Exit Function
            End If
        End If
    End Function
    ' End Check if Stops or Operator Cover (Cost Code & Template Filters) ****************************

    Public Overloads Shared Function CC_IsComponentPartsPDLKit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            CC_IsComponentPartsPDLKit = False
            ' The root is held as AWindow, so the climb needs no cast. DirectCast at the component
            ' parts call throws InvalidCastException if the root is not a Window.
            Dim oTopWin As AWindow

            oTopWin = oWindow
            Do While Not (oTopWin.ParentWindow Is Nothing)
                oTopWin = oTopWin.ParentWindow
            Loop

            Dim sCompPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", True, "")
            Dim sRepComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Replacement Component Part Type", True, "")

            Dim bIsCompParts As Boolean = CSSharedFunctions.CC_IsComponentParts(DirectCast(oTopWin, Window))

            'In case of component parts
            If sCompPartType = "" And bIsCompParts = True And Not oTopWin.SeriesName = "Parts" Then
                sCompPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWin, "Unit", "Component Part Type", False, "")
            End If

            ' "PDL Kit" on either answer makes the rule True. There is no lineal or service
            ' branch.
            If (sCompPartType = "PDL Kit") Or (sRepComponentPartType = "PDL Kit") Then
                CC_IsComponentPartsPDLKit = True
            End If
        End If

    End Function



End Class
