' Answers yes-or-no questions about a configurator window by reading its backend question answers,
' product tree name, parent windowset name, dimensions and lookup attributes, then matching
' literal strings or numeric ranges. Every function takes a Window and returns False when it is
' Nothing. Otherwise each combines helpers such as GetQuestionCurrentBackEndValue, CustomString,
' CustomValue and PK_LookupAttribute with the other CC_ predicates. The component part kit checks
' read "Unit" answers with the plain call first and read again with False as a fourth argument
' when the type is empty and the window is a component part. No state is kept between calls; each
' call reads the window's current values.
Imports TormeVex

Partial Public Class CSSharedFunctions
Inherits VSAPKLibrary
#Region "Component Parts Kit Functions"
    ''' <summary>
    ''' Returns True when either the component part type or the replacement component part type is
    ''' exactly "PDL Kit" and the component part text contains "Interior". For example, type "",
    ''' replacement "PDL Kit" and part "Interior Trim" give True.
    ''' </summary>
    Public Shared Function CC_IsInteriorPDLKit(ByVal oWindow As Window) As Boolean

        'Description:    A function that returns 
        '                True if the component part type is an Interior PDL kit,
        '                else false.

        'Input:          oWindow As a window object.

        'Output:         Boolean
        '                True or False.

        'Allows to use CC_IsComponentParts Function

        Dim strValue As Boolean
        Dim strComponentPartType As String
        Dim strComponentPart As String
        Dim strNewComponentType As String

        If (Not oWindow Is Nothing) Then

            Dim oMasterWindow As Window

            oMasterWindow = oWindow
            Do Until oMasterWindow.ParentWindow Is Nothing
                oMasterWindow = oMasterWindow.ParentWindow
            Loop

            ' All three answers are first read with the plain form of the call; only the type and
            ' the part can be read again below.
            strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
            strComponentPart = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
            strNewComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
            strValue = CC_IsComponentParts(oWindow)
            ' The second read, with False as the extra argument, happens only when the type is
            ' empty and CC_IsComponentParts is True. The part is read again only if it is also
            ' empty. The replacement type is never read again.
            If (strComponentPartType = "") And (strValue = True) Then
                strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", False)
                If (strComponentPart = "") Then
                    strComponentPart = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", False)
                End If
            End If
            ' VB's And does not short-circuit, so Contains runs even when neither type is "PDL
            ' Kit". The match is case-sensitive, so "interior" in lower case would not count.
            If (strComponentPartType = "PDL Kit" Or strNewComponentType = "PDL Kit") And strComponentPart.Contains("Interior") Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same steps as CC_IsInteriorPDLKit but matches "Exterior" in the part text. A part text
    ''' holding both words would make both functions return True.
    ''' </summary>
    Public Shared Function CC_IsExteriorPDLKit(ByVal oWindow As Window) As Boolean

        'Description:    A function that returns 
        '                True if the component part type is an Exterior PDL kit,
        '                else false.

        'Input:          oWindow As a window object.

        'Output:         Boolean
        '                True or False.

        'Allows to use CC_IsComponentParts Function

        Dim strValue As Boolean
        Dim strComponentPartType As String
        Dim strComponentPart As String
        Dim strNewComponentType As String

        If (Not oWindow Is Nothing) Then

            Dim oMasterWindow As Window

            oMasterWindow = oWindow
            Do Until oMasterWindow.ParentWindow Is Nothing
                oMasterWindow = oMasterWindow.ParentWindow
            Loop

            strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
            strComponentPart = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
            strNewComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
            strValue = CC_IsComponentParts(oWindow)
            If (strComponentPartType = "") And (strValue = True) Then
                strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", False)
                If (strComponentPart = "") Then
                    strComponentPart = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", False)
                End If
            End If
            ' The parentheses make either type being "PDL Kit" enough, as long as the part text
            ' also contains "Exterior".
            If (strComponentPartType = "PDL Kit" Or strNewComponentType = "PDL Kit") And strComponentPart.Contains("Exterior") Then
                Return True
            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' Returns True when the component part type or the replacement type equals "ADA Ramp Kit". A
    ''' matching replacement type is enough even if the component part type names something else.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsMiscKit(ByVal oWindow As Window) As Boolean
        'Description:    A function that returns 
        '                True if the component part type is a ADA Ramp Kit,
        '                else false.

        'Input:          oWindow As a window object.

        'Output:         Boolean
        '                True or False.

        'Allows to use CC_IsComponentParts Function

        Dim strValue As Boolean
        Dim strComponentPartType As String
        Dim strNewComponentType As String
        If (Not oWindow Is Nothing) Then

            Dim oMasterWindow As Window

            oMasterWindow = oWindow
            Do Until oMasterWindow.ParentWindow Is Nothing
                oMasterWindow = oMasterWindow.ParentWindow
            Loop

            strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
            strNewComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
            strValue = CC_IsComponentParts(oWindow)
            ' Only the component part type gets the second read. The replacement type is compared
            ' exactly as first read.
            If (strComponentPartType = "") And (strValue = True) Then
                strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", False)

            End If
            ' Exact, case-sensitive comparison, so trailing spaces or other casing give False.
            If (strComponentPartType = "ADA Ramp Kit") Or (strNewComponentType = "ADA Ramp Kit") Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Service variant of CC_IsComponentPartsMiscKit. It looks only at the replacement type, and
    ''' its second read is gated on CC_IsComponentPartsService rather than CC_IsComponentParts.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsMiscKitService(ByVal oWindow As Window) As Boolean
        'Description:    A function that returns 
        '                True if the replacement component part type is a ADA Ramp Kit,
        '                else false.

        'Input:          oWindow As a window object.

        'Output:         Boolean
        '                True or False.

        'Allows to use CC_IsComponentPartsService Function

        Dim strValue As Boolean
        Dim strNewComponentType As String
        If (Not oWindow Is Nothing) Then

            Dim oMasterWindow As Window

            oMasterWindow = oWindow
            Do Until oMasterWindow.ParentWindow Is Nothing
                oMasterWindow = oMasterWindow.ParentWindow
            Loop

            strNewComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
            strValue = CC_IsComponentPartsService(oWindow)
            ' The second read runs only when the first read of the replacement type was empty and
            ' the window is a service component part.
            If (strNewComponentType = "") And (strValue = True) Then
                strNewComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", False)

            End If
            If (strNewComponentType = "ADA Ramp Kit") Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True for "Other Component" on either of two paths. When the window is not field
    ''' service, the component part type is checked, with the usual second read. When it is field
    ''' service and sub-unit-included, the replacement type is checked instead.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsOtherComponent(ByVal oWindow As Window) As Boolean

        'Description:    A function that returns 
        '                True if the component part type is "Other Component",
        '                else false.

        'Input:          oWindow As a window object.

        'Output:         Boolean
        '                True or False.


        If Not oWindow Is Nothing Then

            Dim bIsComponentPrt As Boolean
            Dim bIsSubUnitComponent As Object
            Dim bIsFieldComponentPart As Boolean
            Dim strComponentPartType As String
            Dim strNewCompPartType As Object

            Dim oMasterWindow As Window

            oMasterWindow = oWindow
            Do Until oMasterWindow.ParentWindow Is Nothing
                oMasterWindow = oMasterWindow.ParentWindow
            Loop

            ' All three predicates are called up front on every non-Nothing window, whichever
            ' branch is used below.
            bIsComponentPrt = CC_IsComponentParts(oWindow)
            bIsFieldComponentPart = CC_IsFieldService(oWindow)
            ' The result is held in an Object, so the And on the field-service branch is resolved
            ' late-bound at run time instead of as a plain Boolean And.
            bIsSubUnitComponent = CC_IsSubUnitIncludedComponentParts(oWindow)

            ' This path skips field-service windows, so a field-service window can only match
            ' through the replacement type below.
            If bIsFieldComponentPart = False Then
                strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
                If (strComponentPartType = "") And (bIsComponentPrt = True) Then
                    strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", False)
                End If
                If (strComponentPartType = "Other Component") Then
                    Return True
                End If
            End If


            ' Both conditions must hold. A field-service window that is not sub-unit-included
            ' returns False even if its replacement type is "Other Component".
            If bIsFieldComponentPart And bIsSubUnitComponent Then
                strNewCompPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
                If (strNewCompPartType = "Other Component") Then
                    Return True
                End If
            End If


        End If

        Return False

    End Function


#End Region
    ''' <summary>
    ''' True only when the product tree name from CustomString("ReturnProductTreeName") is exactly
    ''' "Lineal/Bulk Parts". The five CC_IsLineal checks below all depend on this one.
    ''' </summary>
    Public Shared Function CC_IsLinealBulkParts(ByVal oWindow As Window) As Boolean
        If (Not oWindow Is Nothing) Then
            Dim strProductTreeName As String
            ' The second argument is omitted, so CustomString uses its default there, and only the
            ' window is passed.
            strProductTreeName = CustomString("ReturnProductTreeName", , oWindow)

            If (strProductTreeName = "Lineal/Bulk Parts") Then Return True

        End If

        Return False
    End Function

    ''' <summary>
    ''' First confirms a lineal/bulk parts product, then requires the parent windowset's DisplayName
    ''' to be exactly "Exterior Casing/Accessories". The five functions that follow differ only in
    ''' the name compared.
    ''' </summary>
    Public Shared Function CC_IsLinealExteriorCasing(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Exterior Casing/Accessories",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                ' ParentWindowset is checked before DisplayName is read, so a window with no
                ' windowset gives False instead of a null reference error.
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Exterior Casing/Accessories" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same gate as CC_IsLinealExteriorCasing. The windowset DisplayName must be exactly "Interior
    ''' Casing/Accessories".
    ''' </summary>
    Public Shared Function CC_IsLinealInteriorCasing(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Interior Casing/Accessories",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Interior Casing/Accessories" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same gate as the other lineal checks, with the windowset DisplayName "Extension Jambs".
    ''' </summary>
    Public Shared Function CC_IsLinealExtensionJambs(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Extension Jambs",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Extension Jambs" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same gate as the other lineal checks, with the windowset DisplayName "Weatherstrip".
    ''' </summary>
    Public Shared Function CC_IsLinealWeatherstrip(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Weatherstrip",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Weatherstrip" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same gate as the other lineal checks, with the windowset DisplayName "Glazing Bead".
    ''' </summary>
    Public Shared Function CC_IsLinealGlazingBead(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Glazing Bead",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Glazing Bead" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same gate as the other lineal checks. The slash in "Stops/Operator Cover" is part of the
    ''' exact name compared.
    ''' </summary>
    Public Shared Function CC_IsLinealStopsOperatorCover(ByVal oWindow As Window) As Boolean

        'Description:   A function that returns 
        '               True if the parent windowset is "Stops/Operator Cover",
        '               else false.

        '  Input:        oWindow As a window object.

        ' Output:        Boolean
        '                True or False.

        If Not oWindow Is Nothing Then
            ' Validate that it is a Linneal Bulk Parts window first
            Dim bIsLinealBulkParts As Boolean

            bIsLinealBulkParts = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If Not (oWindow.ParentWindowset Is Nothing) Then

                    If oWindow.ParentWindowset.DisplayName = "Stops/Operator Cover" Then

                        Return True

                    End If
                End If
            End If
        End If

        Return False

    End Function


#Region "Multi and French Hinging Option Functions"

    ''' <summary>
    ''' Takes one of two routes by product. Lift-and-slide or multi-slide units test the hinging
    ''' string, and folding doors or windows test their left and right panel counts. Any other
    ''' product gives False.
    ''' </summary>
    Public Shared Function CC_IsCenterOpen(ByVal oWindow As Window) As Boolean
        Dim strValue As String

        If Not (oWindow Is Nothing) Then
            If (CC_IsLiftandSlide(oWindow) Or CC_IsMultiSlide(oWindow)) Then

                ' True when the hinging string contains "LR" anywhere or equals "RAAL" exactly.
                ' For example, "XLRX" contains "LR" and gives True, while "XXR" gives False.
                strValue = CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
                If (strValue.Contains("LR")) Or (strValue = "RAAL") Then
                    Return True
                End If

            ElseIf CC_IsFoldingDoorOrWindow(oWindow) Then

                ' The panel counts are considered only when neither "Floating Panels" nor
                ' "Stationary Panels" is answered "Yes". A blank answer counts as not "Yes".
                Dim strStationary As String, strFloating As String
                strStationary = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stationary Panels")
                strFloating = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels")
                If (Not strFloating = "Yes" And Not strStationary = "Yes") Then
                    Dim nNumLeft As Integer = 0
                    Dim nNumRight As Integer = 0
                    Dim strLeft As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
                    Dim strRight As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")
                    ' A non-numeric or blank count stays 0, which keeps CInt from throwing on text
                    ' answers.
                    If (IsNumeric(strLeft)) Then nNumLeft = CInt(strLeft)
                    If (IsNumeric(strRight)) Then nNumRight = CInt(strRight)
                    ' Both sides need at least one panel. Left "2" and right "3" give True, while
                    ' left "2" and a blank right give False because the right count stays 0.
                    If (nNumLeft > 0 And nNumRight > 0) Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' For lift-and-slide or multi-slide units, looks up attribute "170" for the current "Hinging"
    ''' answer. It returns True only when the lookup gives the exact string "True".
    ''' </summary>
    Public Shared Function CC_IsMultipleFrenchOpen(ByVal oWindow As Window) As Boolean
        Dim strValue As String
        Dim strOpening As String

        If Not (oWindow Is Nothing) Then

            If (CC_IsLiftandSlide(oWindow) Or CC_IsMultiSlide(oWindow)) Then
                strValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                ' CType throws InvalidCastException if the window is not an AWindow, so callers
                ' must pass one here.
                strOpening = PK_LookupAttribute(CType(oWindow, AWindow), "170", strValue, "-", "-")

                If strOpening = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same as CC_IsMultipleFrenchOpen but uses attribute "168". Again, only a lookup result of
    ''' exactly "True" counts.
    ''' </summary>
    Public Shared Function CC_IsCenterStat(ByVal oWindow As Window) As Boolean
        Dim strValue As String
        Dim strStationary As String

        If Not (oWindow Is Nothing) Then

            If (CC_IsLiftandSlide(oWindow) Or CC_IsMultiSlide(oWindow)) Then
                strValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                ' The two "-" arguments are passed the same way as in CC_IsMultipleFrenchOpen. Any
                ' result other than "True", including an empty one, gives False.
                strStationary = PK_LookupAttribute(CType(oWindow, AWindow), "168", strValue, "-", "-")

                If strStationary = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


#End Region

    ''' <summary>
    ''' Screen availability is rejected in order: by width for one or two panels, then by height,
    ''' then by shape; all bounds are inclusive. For example, one panel at width 30 and height 80
    ''' with shape XD gives True, while width 40 gives False.
    ''' </summary>
    Public Shared Function CC_IsXDScreenAvailable(ByVal oWindow As Window) As Boolean

        Dim fPanelsWide As Single

        If Not (oWindow Is Nothing) Then

            ' AndAlso stops before LayoutQuestions is read when there is no windowset. In that
            ' case, or if the question is missing, the panel count stays 0.
            If Not (oWindow.ParentWindowset Is Nothing) AndAlso Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                fPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            ' A panel count other than exactly 1 or 2, including 0, skips both width checks, so
            ' only height and shape decide.
            If ((oWindow.Width > 37.625 Or oWindow.Width < 25.625) And fPanelsWide = 1) Then Return False

            If ((oWindow.Width > 74.1875 Or oWindow.Width < 50.1875) And fPanelsWide = 2) Then Return False

            ' The height range of 79.375 to 98.71875 inclusive applies to every panel count.
            If (oWindow.Height > 98.71875 Or oWindow.Height < 79.375) Then Return False

            ' Shape is checked last. Any window inside the size limits but not of shape XD still
            ' gives False.
            If oWindow.Shape <> WindowTypes.XD Then Return False

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True when a swinging screen is out of limits, and False inside them. It only checks
    ''' exterior doors or a component product of "Exterior Door Swinging Screen". VistaLuxe units
    ''' use their own width and height bounds, in which a dimension of -1 is not flagged.
    ''' </summary>
    Public Shared Function CC_IsXDSwingScreenOutsideLimitations(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then

            Dim bIsEXTSwingDoor As Boolean = CC_IsVistaLuxe(oWindow)
            Dim bIsEXDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bIsStandAloneComponents As Boolean = CC_IsStandAloneComponentPartsScreen(oWindow)
            Dim strSeries As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series")
            Dim strComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            Dim strPanelsWide As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Number of Panels Wide")
            Dim fNumofPanel As Single
            ' The panel count defaults to the layout question and stays 0 when that question or
            ' the windowset is missing.
            If Not (oWindow.ParentWindowset Is Nothing) AndAlso Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                fNumofPanel = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
            ' For stand-alone screens the panel count comes from the component "Number of Panels
            ' Wide" text via Frac2Num instead. A "VistaLuxe Collection" series that is not a
            ' complementary product switches to the VistaLuxe bounds.
            If (bIsStandAloneComponents) Then
                fNumofPanel = CommonConstants.Frac2Num(strPanelsWide)
                If (strSeries = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(oWindow)) Then bIsEXTSwingDoor = True
            End If

            ' Limits for other doors: one panel 25.625 to 43.625, two panels 50.1875 to 86.1875,
            ' height 30 to 122.71875. For example, one panel at width 45 gives True.
            If bIsEXDoor Or strComponentPart = "Exterior Door Swinging Screen" Then
                If Not bIsEXTSwingDoor Then
                    If ((oWindow.Width > 43.625 Or oWindow.Width < 25.625) And fNumofPanel = 1) Then Return True
                    If ((oWindow.Width > 86.1875 Or oWindow.Width < 50.1875) And fNumofPanel = 2) Then Return True
                    If (oWindow.Height > 122.71875 Or oWindow.Height < 30) Then Return True
                Else
                    ' VistaLuxe limits: one panel 26 to 44, two panels 50.78125 to 86.78125,
                    ' height 30 to 122. A Width or Height of -1 is exempt here, so a width of -1
                    ' is never flagged on this path.
                    If ((oWindow.Width > 44 Or oWindow.Width < 26) And oWindow.Width <> -1 And fNumofPanel = 1) Then Return True
                    If ((oWindow.Width > 86.78125 Or oWindow.Width < 50.78125) And oWindow.Width <> -1 And fNumofPanel = 2) Then Return True
                    If ((oWindow.Height > 122 Or oWindow.Height < 30) And oWindow.Height <> -1) Then Return True
                End If
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True when an exterior door's sliding screen outside measurements are out of range:
    ''' width 10 to 54 or height 24 to 122. A check is skipped when the window's own Width or Height
    ''' is -1. For example, a computed width of 60 with a window width of 36 gives True.
    ''' </summary>
    Public Shared Function CC_IsXDSlidingScreenOutsideLimitations(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then

            Dim bIsEXTSwingDoor As Boolean = CC_IsVistaLuxe(oWindow)
            Dim bIsEXDoor As Boolean = CC_IsExteriorDoor(oWindow)
            ' Both measurements come from CustomValue and are converted to Single on assignment.
            ' They are computed for every non-Nothing window, not only exterior doors.
            Dim fOSMW As Single = CustomValue("ReturnSlidingScreenOSMW", oWindow.ParentCommon, oWindow)
            Dim fOSMH As Single = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)

            Dim fNumofPanel As Single
            If Not (oWindow.ParentWindowset Is Nothing) AndAlso Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                fNumofPanel = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
            ' Only exterior doors are checked, and both branches below apply the same bounds.
            If (bIsEXDoor) Then
                If Not bIsEXTSwingDoor Then
                    If ((fOSMW > 54 Or fOSMW < 10) And oWindow.Width <> -1) Then Return True
                    If ((fOSMH > 122 Or fOSMH < 24) And oWindow.Height <> -1) Then Return True
                Else
                    If ((fOSMW > 54 Or fOSMW < 10) And oWindow.Width <> -1) Then Return True
                    If ((fOSMH > 122 Or fOSMH < 24) And oWindow.Height <> -1) Then Return True
                End If
            End If

        End If

        Return False

    End Function
    ''' <summary>
    ''' Applies to Fiberglass or any sash material containing "Steel". A non-Custom Call Height
    ''' counts as valid. For a Custom one, any visible answer whose height exceeds the window height
    ''' by 0.25 to 18.9375 (panel style "1") or 0.25 to 4.75 (other styles) makes the result True.
    ''' </summary>
    Public Shared Function CC_NewKDoorCutDownValid(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then
            Dim strSashMaterial As String
            Dim strPanelStyle As String
            strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
            strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
            ' The Steel test uses Contains, so any material name with "Steel" in it qualifies,
            ' while Fiberglass must match exactly.
            If (strSashMaterial = "Fiberglass") Or (strSashMaterial.Contains("Steel")) Then

                If Not (oWindow.Dimensions Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height") Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height").CurrentAnswer Is Nothing) Then
                    ' The AndAlso chain above guarantees Dimensions, the Call Height entry and its
                    ' current answer all exist before BackendName is read. If any is missing, the
                    ' result falls through to False.
                    If (oWindow.Dimensions("Call Height").CurrentAnswer.BackendName = "Custom") Then

                        Dim oAns As Answer
                        Dim strTempAnsDesc As String
                        ' Each visible answer is tested on its own, and the first one in range
                        ' returns True. Hidden answers are ignored.
                        For Each oAns In oWindow.Dimensions("Call Height").Answers
                            If oAns.Visible Then
                                strTempAnsDesc = oAns.HelpDescription
                                ' "BSH" and double-quote characters are stripped from the help
                                ' description before it is converted to a number with Frac2Num.
                                strTempAnsDesc = Replace(strTempAnsDesc, "BSH", "")
                                strTempAnsDesc = Replace(strTempAnsDesc, """", "")
                                If (strTempAnsDesc <> "") Then
                                    If (strPanelStyle = "1") Then
                                        ' For example, if a stripped description converts to 80
                                        ' and the window height is 70, the difference is 10. That
                                        ' is within the style "1" range but above the 4.75 limit
                                        ' used for other styles.
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height >= 0.25 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 18.9375) Then
                                            Return True
                                        End If
                                    Else
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height >= 0.25 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 4.75) Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' A Call Height answer other than "Custom" counts as valid without any
                        ' height comparison.
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fiberglass only. This is the lower band of the cut-down range: a difference of 0.25 to 4 for
    ''' panel style "1", or 0.25 to 2 for other styles. Unlike CC_NewKDoorCutDownValid, a non-Custom
    ''' Call Height gives False.
    ''' </summary>
    Public Shared Function CC_NewKDoor1CutDown(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then
            Dim strSashMaterial As String
            Dim strPanelStyle As String
            strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
            strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
            If (strSashMaterial = "Fiberglass") Then

                If Not (oWindow.Dimensions Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height") Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height").CurrentAnswer Is Nothing) Then
                    ' The Custom check and the None guards match CC_NewKDoorCutDownValid. Only the
                    ' bands and the non-Custom result differ.
                    If (oWindow.Dimensions("Call Height").CurrentAnswer.BackendName = "Custom") Then

                        Dim oAns As Answer
                        Dim strTempAnsDesc As String
                        For Each oAns In oWindow.Dimensions("Call Height").Answers
                            If oAns.Visible Then
                                strTempAnsDesc = oAns.HelpDescription
                                strTempAnsDesc = Replace(strTempAnsDesc, "BSH", "")
                                strTempAnsDesc = Replace(strTempAnsDesc, """", "")
                                If (strTempAnsDesc <> "") Then
                                    If (strPanelStyle = "1") Then
                                        ' For example, with style "1" a difference of exactly 4
                                        ' falls here and not in CC_NewKDoor2CutDown.
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height >= 0.25 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 4) Then
                                            Return True
                                        End If
                                    Else
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height >= 0.25 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 2) Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' A non-Custom Call Height returns False here, where
                        ' CC_NewKDoorCutDownValid would return True.
                        Return False
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fiberglass only. This is the upper band, above 4 up to 18.9375 for panel style "1" and above
    ''' 2 up to 4.75 for other styles. With CC_NewKDoor1CutDown it splits each valid range at 4 or
    ''' 2.
    ''' </summary>
    Public Shared Function CC_NewKDoor2CutDown(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then
            Dim strSashMaterial As String
            Dim strPanelStyle As String
            strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
            strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
            If (strSashMaterial = "Fiberglass") Then

                If Not (oWindow.Dimensions Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height") Is Nothing) AndAlso Not (oWindow.Dimensions("Call Height").CurrentAnswer Is Nothing) Then
                    If (oWindow.Dimensions("Call Height").CurrentAnswer.BackendName = "Custom") Then

                        Dim oAns As Answer
                        Dim strTempAnsDesc As String
                        For Each oAns In oWindow.Dimensions("Call Height").Answers
                            If oAns.Visible Then
                                strTempAnsDesc = oAns.HelpDescription
                                strTempAnsDesc = Replace(strTempAnsDesc, "BSH", "")
                                strTempAnsDesc = Replace(strTempAnsDesc, """", "")
                                If (strTempAnsDesc <> "") Then
                                    If (strPanelStyle = "1") Then
                                        ' The lower bound is exclusive, so a difference of 4.0625
                                        ' matches here while exactly 4 does not. Different visible
                                        ' answers can make both this and CC_NewKDoor1CutDown
                                        ' return True.
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height > 4 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 18.9375) Then
                                            Return True
                                        End If
                                    Else
                                        If (Frac2Num(strTempAnsDesc) - oWindow.Height > 2 And Frac2Num(strTempAnsDesc) - oWindow.Height <= 4.75) Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        Return False
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' A window of Nothing gives False without calling DetermineMilenixEgress.
    ''' </summary>
    Public Shared Function CC_MeetsMilenixEgress(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            ' The egress result is returned as-is, with no further checks.
            Return DetermineMilenixEgress(oWindow)
        End If
        Return False
    End Function
End Class
