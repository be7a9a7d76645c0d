' Decides whether part reference conditions hold for a window by reading its current back-end
' answers, returning False whenever the window is Nothing. Two checks compare the transom sash
' answer with fixed texts. One climbs to the topmost parent window and tests its component part,
' or its replacement component part when CC_IsFieldService reports field service for that root.
' The four UseAdditionalItems checks share one flow: a hinge or installation clip gate, a lookup
' key built from the component answers, up to four PK_LookupAttribute attempts from exact key to
' wildcards, and a split of the first non-empty result on "::". They differ only in which field of
' that result must read "Screws": index 2, 5, 8 or 11, three fields apart.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Part Reference Conditions - Door, Transom, 2, 3, 4 Sash in 1 Frame"
    ''' <summary>
    ''' Returns True only when the transom sash answer exactly equals one of the three listed texts.
    ''' A Nothing window, a blank answer or any other text falls through to False.
    ''' </summary>
    Public Shared Function CC_DoorTransom234Sash1Frame(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The answer is read from the Unit question group. It is compared as whole text, so it
            ' must carry the full "n Sash in 1 Frame" wording to match.
            Dim sSash As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number Of Sash In Transom Frame", True, "")
            If sSash = "2 Sash in 1 Frame" Or sSash = "3 Sash in 1 Frame" Or sSash = "4 Sash in 1 Frame" Then
                Return True
            End If
        End If
        ' Reached for a Nothing window and for every sash answer other than the three accepted
        ' ones.
        Return False
    End Function
#End Region

#Region "Part Reference Conditions - Door, Transom, 3, 4 Sash in 1 Frame"
    ''' <summary>
    ''' Same check as CC_DoorTransom234Sash1Frame without the two-sash case, so "2 Sash in 1 Frame"
    ''' returns False here while it returns True there.
    ''' </summary>
    Public Shared Function CC_DoorTransom34Sash1Frame(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sSash As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number Of Sash In Transom Frame", True, "")
            ' Both comparisons use the same Unit answer as the function above; only the set of
            ' accepted texts differs.
            If sSash = "3 Sash in 1 Frame" Or sSash = "4 Sash in 1 Frame" Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "Part Reference Conditions - Is SRDS Loose Screen Astragal"
    ''' <summary>
    ''' Returns True when the part being handled is a screen astragal. Every answer comes from the
    ''' root of the ParentWindow chain, so a nested child window gives the same result as its top
    ''' window.
    ''' </summary>
    Public Shared Function CC_IsLooseScreenAstragal(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsFieldService As Boolean
            Dim sComponentPart As String
            Dim sReplComponentPart As String
            Dim oParentWindow As Window
            oParentWindow = oWindow
            ' Follows ParentWindow links until one is Nothing. For a window with no parent the
            ' loop body never runs and the window itself is used as the root.
            While Not oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' The field service test also runs on the root window, so it decides which of the two
            ' part answers below is compared.
            bIsFieldService = CC_IsFieldService(oParentWindow)
            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part", False, "")
            ' In field service mode only the replacement part counts. For example, Component Part
            ' "Screen Astragal" with a different replacement part returns False. Outside field
            ' service only the component part counts.
            If bIsFieldService = True Then
                sReplComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part", False, "")
                If sReplComponentPart = "Screen Astragal" Then Return True
            Else
                If sComponentPart = "Screen Astragal" Then Return True
            End If
        End If
        Return False
    End Function
#End Region


#Region "Part Reference Conditions - Use Additional Items, Select Hardware or Screws, 1 Screws before Hardware"
    ''' <summary>
    ''' Returns True when the hardware pack lookup for a stand-alone hinge or an installation clip
    ''' puts "Screws" in field 2 of its result. Unlike the 2, 3 and 4 variants, its exact lookup key
    ''' also carries the attached-to part.
    ''' </summary>
    Public Shared Function CC_UseAdditionalItems1Screws(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            'CC for % components
            Dim isAttachmentSRDSHinge As Boolean = CC_IsStandAloneComponentPartsHinges(oWindow)

            'CC for Installation clip
            Dim isAttachmentSRDSClips As Boolean = CC_IsStandAloneComponentPartsClips(oWindow)

            ' All answers below are read from the Component Parts group before the hinge or clip
            ' gate is tested, so the reads happen even when no lookup follows.
            Dim fullQuestionText As String
            Dim sSeries As String
            Dim sProduct As String
            Dim sAttachedPart As String
            Dim sUnitOperation As String
            Dim sHingeColor As String
            Dim sPanelThickness As String
            Dim sHingeType As String
            Dim sPanelHinging As String
            Dim sClipType As String
            Dim sSize As String
            Dim sUnitOfMeasure As String
            Dim sBoxQuantity As String
            Dim sReturnValue As String
            Dim sLookupValue As String
            Dim sHardwareLookup As String
            Dim sLookupSplit As String()
            Dim sScrews As String
            Dim iBoxQuantity As Single
            Dim bIsAttachmentSRDSClips As Boolean
            Dim sHardwareQuestSeries As String
            Dim sHardwareQuestPart As String
            Dim sHardwareQuestText As String
            Dim bUnitOfMeasureEachAndIsInstall As Boolean = False

            '343 = Hinge Hardware Pack Quantity
            '339 = Clip Hardware Pack Quantity

            sSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True, "")
            sProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
            sAttachedPart = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "This Part is Attached To or Associated With", True, "")
            sUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True, "")
            sHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True, "")
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True, "")
            sHingeType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True, "")
            sPanelHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True, "")
            sClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True, "")
            sSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")
            sUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True, "")
            sBoxQuantity = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True, "")

            ' These defaults stand when the gate fails. An empty sReturnValue later splits into
            ' one empty field, which makes the function return False.
            sLookupValue = ""
            sReturnValue = ""
            sHardwareLookup = ""
            sScrews = ""
            sHardwareQuestSeries = ""
            iBoxQuantity = 0.0
            bIsAttachmentSRDSClips = False

            'CC for Installation clip
            If isAttachmentSRDSClips = True Then
                ' A stand-alone clip counts only when its Clip Type is exactly "Installation". Any
                ' other clip type leaves the flag False, and without a hinge the lookup is skipped
                ' entirely.
                If sClipType = "Installation" Then
                    bIsAttachmentSRDSClips = True
                End If
            End If

            sHardwareQuestPart = ""
            sHardwareQuestText = ""

            ' Lookups run only for a stand-alone hinge or an installation clip. Otherwise
            ' sReturnValue stays empty.
            If isAttachmentSRDSHinge = True Or (bIsAttachmentSRDSClips = True) Then
                ' Exact key of three parts: series S, product P and attached part A give
                ' "S::P::A". The fallback keys below have only two parts and drop the attached
                ' part.
                fullQuestionText = sSeries & "::" & sProduct & "::" & sAttachedPart
                ' Hinge lookup: the part argument joins operation, panel thickness, hinge type and
                ' panel hinging with "::", and the hinge color is passed alone as the text
                ' argument.
                If isAttachmentSRDSHinge = True Then
                    '% Component Hinge Hardware Pack Quantity Question
                    sHardwareQuestPart = sUnitOperation & "::" & sPanelThickness & "::" & sHingeType & "::" & sPanelHinging
                    sHardwareQuestText = sHingeColor
                    sHardwareQuestSeries = "343"
                End If

                ' This block runs after the hinge block. When both flags are set, the clip series,
                ' part and text overwrite the hinge values, and only a clip lookup is made.
                If bIsAttachmentSRDSClips = True Then
                    '% Component Clip Hardware Pack Quantity Question
                    If sUnitOfMeasure = "Each" Then sBoxQuantity = "0"
                    ' With Unit of Measure "Each", the text becomes "Each::0" whatever Box
                    ' Quantity held. With "Box" and a quantity of "50" it would be "Box::50".
                    sHardwareQuestPart = sClipType & "::" & sSize
                    sHardwareQuestText = sUnitOfMeasure & "::" & sBoxQuantity
                    sHardwareQuestSeries = "339"
                End If
                ' The first attempt uses the exact key. Each later attempt runs only while the
                ' result is still empty, with the same series, part and text arguments.
                sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)

                If sReturnValue = "" Then
                    ' The fallbacks try "*All::*All" first, then "*All::" plus the product, then
                    ' the series plus "::*All". The first non-empty result ends the chain.
                    fullQuestionText = "*All::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = "*All::" & sProduct
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = sSeries & "::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If
            End If

            ' If no lookup ran or all four returned "", Split gives a single empty field. UBound
            ' is then 0, the guard fails, and the function returns False.
            sLookupSplit = Split(sReturnValue, "::")
            ' For example, "x::y::Screws" splits into three fields with UBound 2, and field 2
            ' equals "Screws", so the function returns True. "x::y::Hardware" returns False.
            If UBound(sLookupSplit) >= 2 Then
                sScrews = sLookupSplit(2)
                If sScrews = "Screws" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region


#Region "Part Reference Conditions - Use Additional Items, Select Hardware or Screws, 2 Screws before Hardware"
    ''' <summary>
    ''' Same gate, key parts and fallback chain as CC_UseAdditionalItems1Screws, except that the
    ''' exact key is series and product only. The answer is read from field 5 of the result.
    ''' </summary>
    Public Shared Function CC_UseAdditionalItems2Screws(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            'CC for % components
            Dim isAttachmentSRDSHinge As Boolean = CC_IsStandAloneComponentPartsHinges(oWindow)

            'CC for Installation clip
            Dim isAttachmentSRDSClips As Boolean = CC_IsStandAloneComponentPartsClips(oWindow)

            Dim fullQuestionText As String
            Dim sSeries As String
            Dim sProduct As String
            Dim sUnitOperation As String
            Dim sHingeColor As String
            Dim sPanelThickness As String
            Dim sHingeType As String
            Dim sPanelHinging As String
            Dim sClipType As String
            Dim sSize As String
            Dim sUnitOfMeasure As String
            Dim sBoxQuantity As String
            Dim sReturnValue As String
            Dim sLookupValue As String
            Dim sHardwareLookup As String
            Dim sLookupSplit As String()
            Dim sScrews As String
            Dim iBoxQuantity As Single
            Dim bIsAttachmentSRDSClips As Boolean
            Dim sHardwareQuestSeries As String
            Dim sHardwareQuestPart As String
            Dim sHardwareQuestText As String
            Dim bUnitOfMeasureEachAndIsInstall As Boolean = False

            '343 = Hinge Hardware Pack Quantity
            '339 = Clip Hardware Pack Quantity

            sSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True, "")
            sProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
            sUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True, "")
            sHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True, "")
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True, "")
            sHingeType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True, "")
            sPanelHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True, "")
            sClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True, "")
            sSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")
            sUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True, "")
            sBoxQuantity = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True, "")

            sLookupValue = ""
            sReturnValue = ""
            sHardwareLookup = ""
            sScrews = ""
            sHardwareQuestSeries = ""
            iBoxQuantity = 0.0
            bIsAttachmentSRDSClips = False

            'CC for Installation clip
            If isAttachmentSRDSClips = True Then
                If sClipType = "Installation" Then
                    bIsAttachmentSRDSClips = True
                End If
            End If

            sHardwareQuestPart = ""
            sHardwareQuestText = ""

            If isAttachmentSRDSHinge = True Or (bIsAttachmentSRDSClips = True) Then
                ' Exact key such as "S::P". It has the same two-part shape as the wildcard
                ' fallbacks, and no attached-to part is read in this variant.
                fullQuestionText = sSeries & "::" & sProduct

                If isAttachmentSRDSHinge = True Then
                    '% Component Hinge Hardware Pack Quantity Question
                    sHardwareQuestPart = sUnitOperation & "::" & sPanelThickness & "::" & sHingeType & "::" & sPanelHinging
                    sHardwareQuestText = sHingeColor
                    sHardwareQuestSeries = "343"
                End If

                ' As in the other variants, the clip settings replace the hinge ones when both
                ' flags are set, because this block comes second.
                If bIsAttachmentSRDSClips = True Then
                    '% Component Clip Hardware Pack Quantity Question
                    If sUnitOfMeasure = "Each" Then sBoxQuantity = "0"
                    sHardwareQuestPart = sClipType & "::" & sSize
                    sHardwareQuestText = sUnitOfMeasure & "::" & sBoxQuantity
                    sHardwareQuestSeries = "339"
                End If
                ' Lookup order matches the first variant: exact key, then "*All::*All", then
                ' "*All::" plus the product, then the series plus "::*All", stopping at the first
                ' non-empty result.
                sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)

                If sReturnValue = "" Then
                    fullQuestionText = "*All::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = "*All::" & sProduct
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = sSeries & "::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If
            End If

            ' A result with fewer than six fields does not pass this guard, so the function
            ' returns False when the returned value lacks a field at index 5.
            sLookupSplit = Split(sReturnValue, "::")
            If UBound(sLookupSplit) >= 5 Then
                ' For example, "a::b::c::d::e::Screws" has UBound 5 and returns True. A
                ' three-field result that would satisfy CC_UseAdditionalItems1Screws is rejected
                ' here.
                sScrews = sLookupSplit(5)
                If sScrews = "Screws" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


#End Region


#Region "Part Reference Conditions - Use Additional Items, Select Hardware or Screws, 3 Screws before Hardware"
    ''' <summary>
    ''' Same gating, key shapes and fallbacks as CC_UseAdditionalItems2Screws, but the decision
    ''' rests on field 8. The result therefore needs at least nine "::"-separated fields before it
    ''' can return True.
    ''' </summary>
    Public Shared Function CC_UseAdditionalItems3Screws(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            'CC for % components
            Dim isAttachmentSRDSHinge As Boolean = CC_IsStandAloneComponentPartsHinges(oWindow)

            'CC for Installation clip
            Dim isAttachmentSRDSClips As Boolean = CC_IsStandAloneComponentPartsClips(oWindow)

            Dim fullQuestionText As String
            Dim sSeries As String
            Dim sProduct As String
            Dim sUnitOperation As String
            Dim sHingeColor As String
            Dim sPanelThickness As String
            Dim sHingeType As String
            Dim sPanelHinging As String
            Dim sClipType As String
            Dim sSize As String
            Dim sUnitOfMeasure As String
            Dim sBoxQuantity As String
            Dim sReturnValue As String
            Dim sLookupValue As String
            Dim sHardwareLookup As String
            Dim sLookupSplit As String()
            Dim sScrews As String
            Dim iBoxQuantity As Single
            Dim bIsAttachmentSRDSClips As Boolean
            Dim sHardwareQuestSeries As String
            Dim sHardwareQuestPart As String
            Dim sHardwareQuestText As String
            Dim bUnitOfMeasureEachAndIsInstall As Boolean = False

            '343 = Hinge Hardware Pack Quantity
            '339 = Clip Hardware Pack Quantity

            sSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True, "")
            sProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
            sUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True, "")
            sHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True, "")
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True, "")
            sHingeType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True, "")
            sPanelHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True, "")
            sClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True, "")
            sSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")
            sUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True, "")
            sBoxQuantity = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True, "")

            sLookupValue = ""
            sReturnValue = ""
            sHardwareLookup = ""
            sScrews = ""
            sHardwareQuestSeries = ""
            iBoxQuantity = 0.0
            bIsAttachmentSRDSClips = False

            'CC for Installation clip
            If isAttachmentSRDSClips = True Then
                If sClipType = "Installation" Then
                    bIsAttachmentSRDSClips = True
                End If
            End If

            sHardwareQuestPart = ""
            sHardwareQuestText = ""

            If isAttachmentSRDSHinge = True Or (bIsAttachmentSRDSClips = True) Then
                ' Two-part exact key, series then product. Only the series number, part and text
                ' differ between the hinge and clip cases.
                fullQuestionText = sSeries & "::" & sProduct

                If isAttachmentSRDSHinge = True Then
                    '% Component Hinge Hardware Pack Quantity Question
                    sHardwareQuestPart = sUnitOperation & "::" & sPanelThickness & "::" & sHingeType & "::" & sPanelHinging
                    sHardwareQuestText = sHingeColor
                    sHardwareQuestSeries = "343"
                End If

                If bIsAttachmentSRDSClips = True Then
                    '% Component Clip Hardware Pack Quantity Question
                    If sUnitOfMeasure = "Each" Then sBoxQuantity = "0"
                    sHardwareQuestPart = sClipType & "::" & sSize
                    sHardwareQuestText = sUnitOfMeasure & "::" & sBoxQuantity
                    sHardwareQuestSeries = "339"
                End If
                ' An empty result from this attempt passes control to the wildcard attempts below.
                ' A non-empty one, even with too few fields, stops the chain.
                sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)

                If sReturnValue = "" Then
                    fullQuestionText = "*All::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = "*All::" & sProduct
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = sSeries & "::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If
            End If

            sLookupSplit = Split(sReturnValue, "::")
            ' Fields 0 to 7 are not examined. Only index 8 must equal "Screws" exactly, and a
            ' result with eight or fewer fields returns False.
            If UBound(sLookupSplit) >= 8 Then
                sScrews = sLookupSplit(8)
                If sScrews = "Screws" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


#End Region

#Region "Part Reference Conditions - Use Additional Items, Select Hardware or Screws, 4 Screws before Hardware"
    ''' <summary>
    ''' Fourth variant with the same gate, keys and fallbacks as CC_UseAdditionalItems2Screws and
    ''' CC_UseAdditionalItems3Screws. The decision rests on field 11, so the result needs at least
    ''' twelve fields.
    ''' </summary>
    Public Shared Function CC_UseAdditionalItems4Screws(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            'CC for % components
            Dim isAttachmentSRDSHinge As Boolean = CC_IsStandAloneComponentPartsHinges(oWindow)

            'CC for Installation clip
            Dim isAttachmentSRDSClips As Boolean = CC_IsStandAloneComponentPartsClips(oWindow)

            Dim fullQuestionText As String
            Dim sSeries As String
            Dim sProduct As String
            Dim sUnitOperation As String
            Dim sHingeColor As String
            Dim sPanelThickness As String
            Dim sHingeType As String
            Dim sPanelHinging As String
            Dim sClipType As String
            Dim sSize As String
            Dim sUnitOfMeasure As String
            Dim sBoxQuantity As String
            Dim sReturnValue As String
            Dim sLookupValue As String
            Dim sHardwareLookup As String
            Dim sLookupSplit As String()
            Dim sScrews As String
            Dim iBoxQuantity As Single
            Dim bIsAttachmentSRDSClips As Boolean
            Dim sHardwareQuestSeries As String
            Dim sHardwareQuestPart As String
            Dim sHardwareQuestText As String
            Dim bUnitOfMeasureEachAndIsInstall As Boolean = False

            '343 = Hinge Hardware Pack Quantity
            '339 = Clip Hardware Pack Quantity

            sSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True, "")
            sProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
            sUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True, "")
            sHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True, "")
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True, "")
            sHingeType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True, "")
            sPanelHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True, "")
            sClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True, "")
            sSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")
            sUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True, "")
            sBoxQuantity = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True, "")

            sLookupValue = ""
            sReturnValue = ""
            sHardwareLookup = ""
            sScrews = ""
            sHardwareQuestSeries = ""
            iBoxQuantity = 0.0
            bIsAttachmentSRDSClips = False

            'CC for Installation clip
            If isAttachmentSRDSClips = True Then
                If sClipType = "Installation" Then
                    bIsAttachmentSRDSClips = True
                End If
            End If

            sHardwareQuestPart = ""
            sHardwareQuestText = ""

            ' Gate as in the other variants: a stand-alone hinge, or a stand-alone clip whose Clip
            ' Type is "Installation".
            If isAttachmentSRDSHinge = True Or (bIsAttachmentSRDSClips = True) Then
                fullQuestionText = sSeries & "::" & sProduct

                If isAttachmentSRDSHinge = True Then
                    '% Component Hinge Hardware Pack Quantity Question
                    sHardwareQuestPart = sUnitOperation & "::" & sPanelThickness & "::" & sHingeType & "::" & sPanelHinging
                    sHardwareQuestText = sHingeColor
                    sHardwareQuestSeries = "343"
                End If

                If bIsAttachmentSRDSClips = True Then
                    '% Component Clip Hardware Pack Quantity Question
                    If sUnitOfMeasure = "Each" Then sBoxQuantity = "0"
                    sHardwareQuestPart = sClipType & "::" & sSize
                    sHardwareQuestText = sUnitOfMeasure & "::" & sBoxQuantity
                    sHardwareQuestSeries = "339"
                End If
                ' The result string is kept whole until after the fallbacks. The split below only
                ' looks at the first non-empty string returned.
                sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)

                If sReturnValue = "" Then
                    fullQuestionText = "*All::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = "*All::" & sProduct
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If

                If sReturnValue = "" Then
                    fullQuestionText = sSeries & "::*All"
                    sReturnValue = PK_LookupAttribute(oWindow, sHardwareQuestSeries, fullQuestionText, sHardwareQuestPart, sHardwareQuestText)
                End If
            End If

            sLookupSplit = Split(sReturnValue, "::")
            ' UBound 11 means at least twelve fields. For example, a nine-field result that
            ' satisfies CC_UseAdditionalItems3Screws fails here and returns False.
            If UBound(sLookupSplit) >= 11 Then
                sScrews = sLookupSplit(11)
                If sScrews = "Screws" Then
                    Return True
                End If
            End If
        End If
        ' Reached for a Nothing window, a failed gate, an empty or short result, or a field 11
        ' other than "Screws".
        Return False
    End Function
#End Region

End Class
