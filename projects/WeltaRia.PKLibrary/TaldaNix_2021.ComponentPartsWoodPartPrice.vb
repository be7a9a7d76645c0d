' Computes prices for component part lines, basement units and the component part minimum charge,
' each from a window's question answers and the price book that GetPriceBookID selects.
' ComponentPartsWoodPartPrice reads the Component Parts answers and takes a base price from an
' attribute lookup. Later part-family blocks overwrite that price in order, Forgent parts are
' converted with cost multipliers, and the result is scaled by length in feet, adjusted for
' radius, thickness and cutdown, rounded, and multiplied by quantity. VinylBasementUnitPrice
' chooses between a width-by-height table and a custom value, depending on the nominal size
' answer. MinimumComponentPartsPrice returns a looked-up minimum only for glazing bead kits. The
' functions share no state, since every value lives in locals of the call.
Imports ZALDETIA.Services.Data
Imports ZALDETIA.DataServices
Imports WeltaRia.Data
Imports ZALDETIA.UnitaryDatabaseObjects
Imports ZALDETIA.FrameworkServices
Imports TormeVex
Imports ZALDETIA.SharedLibrary

Partial Public Class TaldaNix_2021
  Inherits WeltaRia.VSAPKLibrary

  ''' <summary>
  ''' Returns the extended price, which is the per-piece price times the quantity, for one component
  ''' part. Step order matters: each matching block below overwrites nCompPartPrice, so the last
  ''' in-range lookup wins before the Forgent conversion, length scaling, surcharges, rounding and
  ''' cutdown run in that sequence.
  ''' </summary>
  Private Function ComponentPartsWoodPartPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single


    Dim bIsInteriorApplied As Boolean = False
    Dim bHasCutdown As Boolean = False
    Dim bIsGlazingBeadKit As Boolean = False
    Dim bIsStandardCompParts As Boolean = False
    Dim bIsDoubleHung As Boolean = False
    Dim bIsSingleHung As Boolean = False
    Dim bIsDoubleSlider As Boolean = False
    Dim bIsSingleSlider As Boolean = False
    Dim bIsComboDH As Boolean = False
    Dim bIsComboStudio As Boolean = False

    Dim nPriceCode As WeltaRia.Data.PricingReturnCodes
    Dim nBaseUnitPrice As Single
    Dim nTotalAdjustment As Single

    Dim vWidth As Object
    Dim sRetDate As String = ""


    Dim nComponentPartUnitPrice As Single
    Dim nUnitPrice As Single
    Dim nUnitAdjustment As Single
    Dim nTotalUnitAdjustment As Single
    Dim nForgentCutDown As Single
    Dim nHungAdj As Single
    Dim nRoughWidth As Single
    Dim nRoughHeight As Single
    Dim nWidth As Single
    Dim nPieceLength As Single
    Dim sPartLen As String
    Dim vLen1 As Object
    Dim nSizeLen1 As Single
    Dim vAdjustWidth As Object
    Dim sFinish As String
    Dim sPartCategory As String
    Dim sExteriorColor As String
    Dim sLocation As String
    Dim sPart As String
    Dim sWhichPiece As String
    Dim sComponentLookup As String
    Dim sSeriesName As String
    Dim vSpecies As String
    Dim sPartColor As String
    Dim sRadius As String
    Dim nProfileThickness As Single
    Dim nProfileWidth As Single
    Dim nQty As Single
    Dim sCoord As String = ""
    Dim sPartPrice As String
    Dim nCoord As Single = 0
    Dim sLookupArg1 As Object = ""
    Dim sLookupArg3 As Object = "-"
    Dim sLookupArg4 As Object = "-"
    Dim sMulled As String
    Dim sFingerJoint As String
    Dim vRawPrice As Object
    Dim sRawAddn As String
    Dim nPriceAddn As Single
    Dim vRawdblAddn As Object
    Dim nPriceDblAddn As Single
    Dim sSFH As String = "0"
    Dim nCompPartPrice As Single = 0
    Dim nSFPrice As Single = 0
    Dim vSubValues() As String
    Dim bIsVinyl As Boolean
    Dim bIsForgentGlazingBeadKit As Boolean
    Dim bIsWoodPartVinylProfileCutDown As Boolean
    Dim bIsComponentPartsWoodPartForgent As Boolean
    Dim bIsInForgentCutDown As Boolean = False


    '*** get the part price
    sSeriesName = oWindow.SeriesName

    bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)

    Dim nPriceBookID As Integer = Me.GetPriceBookID(oWindow.LibraryObject)

    sComponentLookup = CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow)

    '*** get rough Width/height -- no, doesn't get the componentpart dim for radius
    sPartLen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, sRetDate)
    ' The date argument is reset before every question read, so each read starts from the same
    ' value rather than whatever the previous read left in it.
    sRetDate = ""
    sFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, sRetDate)
    sRetDate = ""
    sExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, sRetDate)
    sRetDate = ""
    sPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True, sRetDate)
    sRetDate = ""
    sPartCategory = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category", True, sRetDate)
    sRetDate = ""
    sLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Location", True, sRetDate)
    sRetDate = ""
    sRadius = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Radius", True, sRetDate)
    sRetDate = ""
    sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Which Piece", True, sRetDate)
    sRetDate = ""
    vSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Species", True, sRetDate)
    sRetDate = ""
    ' sPartColor holds the back-end text of the "Profile Width" question, not a color. Later
    ' blocks turn it into a number when IsNumeric allows it.
    sPartColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Profile Width", True, sRetDate)
    ' The numeric width and thickness read here drive every bucket choice below. The 2824 block
    ' may replace the width with the parsed text value.
    nProfileWidth = CType(oWindow.QuestionGroups("Component Parts").Questions("Profile Width").CurrentFloatValue, Single)
    nProfileThickness = CType(oWindow.QuestionGroups("Component Parts").Questions("Profile Thickness").CurrentFloatValue, Single)
    sRetDate = ""
    sFingerJoint = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Fingerjoints", True, sRetDate)
    bIsGlazingBeadKit = CSSharedFunctions.CC_IsComponentPartsGlazingBead(oWindow)
    bIsStandardCompParts = CSSharedFunctions.CC_IsComponentPartKit(oWindow)
    bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow)
    bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow)
    bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
    bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)
    bIsComboDH = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow)
    bIsComboStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow)

    ' Only a window that is both a glazing bead kit and a standard component part kit has its
    ' profile, category and location replaced, so every lookup below uses the fixed bead cover
    ' part. Hung, slider and combination types get the DH cover, and all others get the CS/AW
    ' cover.
    If bIsGlazingBeadKit And bIsStandardCompParts Then
      If bIsDoubleHung Or bIsSingleHung Or bIsDoubleSlider Or bIsSingleSlider Or bIsComboDH Or bIsComboStudio Then
        sPart = "FORGENT GLAZING BEAD COVER BTM DH (1448)"
      Else
        sPart = "FORGENT GLAZING BEAD COVER CS/AW (1124)"
      End If
      sPartCategory = "Glazing Bead"
      sLocation = "Interior Part"
    End If

    ' Quantity stays 1 for glazing bead kits and for any series whose name contains "Forgent"
    ' (case-sensitive). Only other parts use the Quantity answer.
    nQty = 1
    If Not bIsGlazingBeadKit And Not sSeriesName.Contains("Forgent") Then
      nQty = CType(oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue, Single)
    End If



    Dim sDimsAdj As String
    Dim sProfSize As String = ""
    Dim nProfileSize As Single = 0.0

    If sPartColor <> "" Then
      nProfileSize = CType(CommonConstants.Frac2Num(sPartColor), Single)
    End If

    bHasCutdown = CType("False", Boolean)


    Dim vtDBLookups() As String = Split(sComponentLookup, "|")

    nCoord = 0
    nPieceLength = 0

    bIsWoodPartVinylProfileCutDown = CSSharedFunctions.CC_IsGrowProfileWoodPart(oWindow)

    bIsComponentPartsWoodPartForgent = CSSharedFunctions.CC_IsComponentPartsWoodPartForgent(oWindow)

    bIsForgentGlazingBeadKit = CType("True", Boolean)

    Dim nBlock As Single = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

    nRoughHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
    nRoughWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

    nSizeLen1 = 0
    nHungAdj = 0
    nComponentPartUnitPrice = 0
    nBaseUnitPrice = 0
    nUnitPrice = 0

    vAdjustWidth = (nRoughHeight / 12)
    vLen1 = (nRoughWidth / 12)

    nWidth = 0
    nTotalAdjustment = 0
    sDimsAdj = ""

    nPieceLength = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue

    ' The part length is in inches, so dividing by 12 gives feet, the multiplier used by the
    ' length scaling further down. A length of 0 becomes 1, so an unlengthed part is priced as one
    ' unit instead of zero. Example: 30 inches gives 2.5, so a 4.00 price becomes 10.00.
    nSizeLen1 = (nPieceLength / 12)
    If nSizeLen1 = 0 Then
      nSizeLen1 = 1
    End If


    ' The third lookup argument is "Category::Location". Every attribute lookup below uses it
    ' until the 4245 block or the Forgent and cutdown lookups replace it.
    sLookupArg3 = sPartCategory & "::" & sLocation
    sLookupArg4 = "-"
    ' This lookup returns one "::"-separated string that holds the default price, a length and a
    ' second value, parsed below.
    vRawdblAddn = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))


    sSFH = "0"
    sMulled = "0"
    sPartPrice = "0"
    nPriceAddn = 0
    nPriceDblAddn = 0


    ' Field 0 is taken as the price only when at least two fields exist. Field 1 is the length,
    ' and it falls back to field 3 when it is "0". Field 2 becomes nPriceDblAddn, and it falls
    ' back to field 4 when it is "0". Example: "12.5::96::8" gives price 12.5, length 96 and 8.
    If vRawdblAddn <> "" Then
      vSubValues = Split(vRawdblAddn, "::")
      If UBound(vSubValues) > 0 Then
        sPartPrice = vSubValues(0)
      End If
      If UBound(vSubValues) > 1 Then
        sSFH = vSubValues(1)
        If sSFH = "0" AndAlso UBound(vSubValues) >= 3 Then
          sSFH = vSubValues(3)
        End If
      End If
      If UBound(vSubValues) >= 2 Then
        sMulled = vSubValues(2)
        If sMulled = "0" AndAlso UBound(vSubValues) >= 4 Then
          sMulled = vSubValues(4)
        End If
      End If
    End If

    ' These two conversions have no IsNumeric check, so each field must parse as a number. Without
    ' a lookup result both stay "0".
    vWidth = CType(sSFH, Single)
    nPriceDblAddn = CType(sMulled, Single)


    Dim blnIsRadius As Boolean = False
    Dim blnIsTotalDim As Boolean = False
    Dim blnIsExpandoQty As Boolean = False


    ' blnIsTotalDim stays True only when the ordered piece length equals the looked-up length.
    ' Otherwise the piece counts as cut to length, which selects the third Forgent multiplier and
    ' the per-foot scaling for Forgent parts.
    bIsInteriorApplied = False
    blnIsTotalDim = True
    blnIsExpandoQty = True
    If nPieceLength <> vWidth Then
      bIsInteriorApplied = True
      blnIsTotalDim = False
    End If

    ' Non-numeric price text leaves the price at 0 unless a later block supplies one.
    If IsNumeric(sPartPrice) Then
      nCompPartPrice = CType(sPartPrice, Single)
    End If



    ' In Visual Basic And binds tighter than Or, so the vinyl-profile cut-down flag gates only the
    ' mull group (mull category, 4187, 4184, 4229). Parts containing 4503, 4509, 4546, 4547 or
    ' 4245 enter this block unconditionally.
    If sPart.Contains("4503") Or sPart.Contains("4509") Or sPart.Contains("4546") Or sPart.Contains("4547") _
    Or ((sPartCategory = "Mull Covers/Mull Casing") Or sPart.Contains("4187") Or sPart.Contains("4184") Or sPart.Contains("4229")) And bIsWoodPartVinylProfileCutDown _
    Or sPart.Contains("4245") Then

      vRawPrice = "Yes"

      If (sPart.Contains("4503") Or sPart.Contains("4509") Or sPart.Contains("4546") Or sPart.Contains("4547")) Then


        '*** change lookup to extension jamb face dimension
        Dim nExtensionJambFaceDimension As Single = 0.0
        Dim vExtensionJambFaceDim As Object = oWindow.QuestionGroups("Component Parts").Questions("Extension Jamb Face Dimension").CurrentFloatValue
        nExtensionJambFaceDimension = CType(vExtensionJambFaceDim, Single)


        If IsNumeric(sPartColor) Then
          nProfileSize = CType(sPartColor, Single)
        End If

        ' The profile width is rounded up to the next table band. Example: 6 gives "7.5625".
        ' Widths over 24 leave the fourth argument at "-".
        If (nProfileWidth <= 5.1875) Then
          sLookupArg4 = "5.1875"
        ElseIf (nProfileWidth <= 7.5625) Then
          sLookupArg4 = "7.5625"
        ElseIf (nProfileWidth <= 10) Then
          sLookupArg4 = "10"
        ElseIf (nProfileWidth <= 15) Then
          sLookupArg4 = "15"
        ElseIf (nProfileWidth <= 20) Then
          sLookupArg4 = "20"
        ElseIf (nProfileWidth <= 24) Then
          sLookupArg4 = "24"
        End If
      End If

      If ((sPartCategory = "Mull Covers/Mull Casing") Or sPart.Contains("4187") Or sPart.Contains("4184") Or sPart.Contains("4229")) And bIsWoodPartVinylProfileCutDown Then

        ' Mull widths round up in the same way. Example: 2.5 gives "3", and anything over 10 gives
        ' "99".
        If (nProfileWidth <= 0.25) Then
          sLookupArg4 = ".25"
        ElseIf (nProfileWidth <= 1) Then
          sLookupArg4 = "1"
        ElseIf (nProfileWidth <= 3) Then
          sLookupArg4 = "3"
        ElseIf (nProfileWidth <= 6) Then
          sLookupArg4 = "6"
        ElseIf (nProfileWidth <= 10) Then
          sLookupArg4 = "10"
        Else
          sLookupArg4 = "99"
        End If

      End If

      ' Unlike the later blocks, this one assigns the result without a range check. nSFPrice
      ' starts at 0, so a non-numeric result here sets the price to 0.
      vRawdblAddn = CommonConstants.PK_LookupAttribute(oWindow, CType(349, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))

      If IsNumeric(vRawdblAddn) Then
        nSFPrice = CType(vRawdblAddn, Single)
      End If

      nCompPartPrice = nSFPrice
    End If

    sCoord = "0"

    '*** get price for extension jambs
    If Not (sPart.Contains("4503") Or sPart.Contains("4509") Or sPart.Contains("4546") Or sPart.Contains("4547") _
    Or sPart.Contains("4245") _
    Or sPart.Contains("4254") Or sPart.Contains("4551") Or sPart.Contains("4858") _
    Or sPart.Contains("4255") Or sPart.Contains("4552")) _
    And (sPartCategory = "Extension Jambs") Then

      sLookupArg4 = "-"
      sCoord = CType(CommonConstants.PK_LookupAttribute(oWindow, CType(349, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String)), String)

      If IsNumeric(sCoord) Then
        nSFPrice = CType(sCoord, Single)
      End If

      ' Only a result strictly between 0 and 999997 replaces the price, and otherwise the earlier
      ' price is kept. nSFPrice is never reset between blocks, so a non-numeric result leaves the
      ' value from an earlier lookup in nSFPrice.
      If nSFPrice > 0 And nSFPrice < 999997 Then
        nCompPartPrice = nSFPrice
      End If

    End If


    ' Some families here (4264, 4484, 4268 and others) also passed the previous block, so this
    ' lookup runs second and wins when it is in range. Families not re-bucketed below keep "-" as
    ' the fourth argument.
    If (sPart.Contains("4254") Or sPart.Contains("4551") Or sPart.Contains("4858") _
    Or sPart.Contains("4255") Or sPart.Contains("4552") _
    Or sPart.Contains("4264") Or sPart.Contains("4484") _
    Or sPart.Contains("4268") Or sPart.Contains("4485") Or sPart.Contains("4537") Or sPart.Contains("4486") Or sPart.Contains("4873") _
    Or sPart.Contains("4276") Or sPart.Contains("4553") _
    Or sPart.Contains("4299") Or sPart.Contains("4483")) _
    And (sPartCategory = "Extension Jambs") Then


      If (sPart.Contains("4254") Or sPart.Contains("4551") Or sPart.Contains("4858") _
      Or sPart.Contains("4264") Or sPart.Contains("4484") _
      Or sPart.Contains("4268") Or sPart.Contains("4485") Or sPart.Contains("4537") Or sPart.Contains("4486") Or sPart.Contains("4873")) Then

        '*** change lookup to plane down to this face dimension
        Dim nPlaneDimension As Single = 0.0
        Dim sDownFrom As String = 4
        Dim vPlaneToFaceDim As Object = oWindow.QuestionGroups("Component Parts").Questions("Plane Down To This Face Dimension").CurrentFloatValue
        nPlaneDimension = CType(vPlaneToFaceDim, Single)


        ' The plane-down dimension picks a band. The second band tests below 4.375 but maps to
        ' "4.25", so 4.3 gives "4.25" and 4.375 gives "5.5625". Anything over 20 gives "24".
        If (nPlaneDimension <= 1.8125) Then
          sLookupArg4 = "1.8125"
        ElseIf (nPlaneDimension < 4.375) Then
          sLookupArg4 = "4.25"
        ElseIf (nPlaneDimension <= 5.5625) Then
          sLookupArg4 = "5.5625"
        ElseIf (nPlaneDimension <= 15) Then
          sLookupArg4 = "15"
        ElseIf (nPlaneDimension <= 20) Then
          sLookupArg4 = "20"
        Else
          sLookupArg4 = "24"
        End If

      End If

      sCoord = CType(CommonConstants.PK_LookupAttribute(oWindow, CType(349, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String)), String)

      If IsNumeric(sCoord) Then
        nSFPrice = CType(sCoord, Single)
      End If

      If nSFPrice > 0 And nSFPrice < 999997 Then
        nCompPartPrice = nSFPrice
      End If


    End If


    'verify if the part has a cut down
    'lookup attrib code
    If sPart.Contains("2824") Then

      ' For part 2824, thickness selects the letter class used later by the thickness factor, and
      ' width selects the lookup bucket.
      Dim nCutDowns As Single = 0.0
      Dim sCutDowns As String = 4
      ' Numeric Profile Width text overrides the float answer, and this width also feeds the
      ' radius-independent scaling checks below.
      If IsNumeric(sPartColor) Then
        nProfileWidth = CType(sPartColor, Single)
      End If

      ' A thickness above 2 leaves the class empty.
      If (nProfileThickness <= 1.25) Then
        sProfSize = "A"
      ElseIf (nProfileThickness <= 1.75) Then
        sProfSize = "B"
      ElseIf (nProfileThickness <= 2) Then
        sProfSize = "C"
      End If


      'Pine/2824
      If (nProfileWidth <= 2) Then
        sLookupArg4 = "2"
      ElseIf (nProfileWidth < 3.5) Then
        sLookupArg4 = "3.4375"
      ElseIf (nProfileWidth = 3.5) Then
        sLookupArg4 = "3.5"
      ElseIf (nProfileWidth <= 4) Then
        sLookupArg4 = "4"
      ElseIf (nProfileWidth <= 6) Then
        sLookupArg4 = "6"
      ElseIf (nProfileWidth <= 8) Then
        sLookupArg4 = "8"
      ElseIf (nProfileWidth <= 10) Then
        sLookupArg4 = "10"
      Else
        sLookupArg4 = "12"
      End If


      sCoord = CType(CommonConstants.PK_LookupAttribute(oWindow, CType(349, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String)), String)

      If IsNumeric(sCoord) Then
        nSFPrice = CType(sCoord, Single)
      End If

      If nSFPrice > 0 And nSFPrice < 999997 Then
        nCompPartPrice = nSFPrice
      End If


    End If

    ' 4245 extension jambs are priced from code 1683, keyed by a construction size label instead
    ' of the attribute table. This replaces any price set by the earlier 4245 lookup when the
    ' result is in range.
    If sPart.Contains("4245") And (sPartCategory = "Extension Jambs") Then

      '*** get extension jamb face dimension question  
      Dim nExtensionJambFaceDimension As Single = 0.0
      Dim sNewConstLen As String = 4
      Dim vExtensionJambFaceDim As Object = oWindow.QuestionGroups("Component Parts").Questions("Extension Jamb Face Dimension").CurrentFloatValue
      nExtensionJambFaceDimension = CType(vExtensionJambFaceDim, Single)

      '*** set dimensions for lookup

      Dim sConstructionDim As String = ""
      ' Example: a width of 5 gives "6 9/16\"", and a width over 6.8125 gives "Other".
      If nProfileWidth <= 4 Then
        sConstructionDim = "4 9/16"""
      ElseIf nProfileWidth <= 6.5625 Then
        sConstructionDim = "6 9/16"""
      ElseIf nProfileWidth <= 6.8125 Then
        sConstructionDim = "6 13/16"""
      Else
        sConstructionDim = "Other"
      End If

      sNewConstLen = sConstructionDim
      vRawPrice = "New Construction - Glastra"
      sLookupArg3 = "-"

      ' blnIsExpandoQty is set True earlier, so the third argument becomes "cost" here.
      If blnIsExpandoQty = True Then
        sLookupArg3 = "cost"
      Else
        bIsForgentGlazingBeadKit = False
      End If

      nSFPrice = DataAccess.LookupPricingAttr(sNewConstLen, "1683", CType(vRawPrice, String), CType(sLookupArg3, String), nPriceBookID)

      If nSFPrice > 0 And nSFPrice < 999997 Then
        nCompPartPrice = nSFPrice
      End If


    End If


    bIsInForgentCutDown = False
    nForgentCutDown = 0

    ' Forgent wood parts, and Forgent-series glazing bead kits, turn the list price into a Forgent
    ' price through looked-up divisors.
    If bIsComponentPartsWoodPartForgent Or (bIsStandardCompParts And bIsGlazingBeadKit And sSeriesName.Contains("Forgent")) Then

      ' sPart is reused as the lookup key for the multiplier rows and restored afterwards, because
      ' later checks (OG LUG, 2824, SILL/SIDE, cutdown) need the real profile text.
      Dim sForgentPart As String = sPart
      'check for forgent messaging
      sPart = "Forgent Cost Mulitplier1"
      sLookupArg3 = "-"
      sLookupArg4 = "-"
      Dim nMultiplier1 As Single = 0.0
      Dim nMultiplier2 As Single = 0.0
      Dim nMultiplier3 As Single = 0.0
      Dim nForgentPrice As Single = 0.0
      Dim vRaw As Object

      vRaw = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))
      If IsNumeric(vRaw) Then
        nMultiplier1 = CType(vRaw, Single)
      End If

      '*** second multiplyer 
      sPart = "Forgent Cost Multiplier2"
      Dim vRaw2 As Object

      vRaw2 = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))
      If IsNumeric(vRaw2) Then
        nMultiplier2 = CType(vRaw2, Single)
      End If

      ' A non-numeric multiplier stays 0, so both multiplier rows must hold numbers.
      nForgentPrice = ((nCompPartPrice / nMultiplier1) / nMultiplier2)

      If (Not blnIsTotalDim) Then
        'third multiplyer 
        sPart = "Forgent Cost Mulitplier3"

        Dim vRaw3 As Object

        vRaw3 = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))

        If IsNumeric(vRaw3) Then
          nMultiplier3 = CType(vRaw3, Single)
        End If

        ' For a cut-to-length piece the price becomes per foot: divide by nPriceDblAddn, multiply
        ' by 12, divide by multiplier 3, then add the cut-down charge per piece. Example: 40 / 96
        ' × 12 / 1 = 5, plus 2 gives 7. The length scaling below then multiplies this by the feet.
        nForgentPrice = ((nForgentPrice / nPriceDblAddn) * 12) / nMultiplier3

        'check if we need to cut down
        sPart = "Forgent Cut Down Per Piece"

        Dim vRaw4 As Object

        vRaw4 = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))

        If IsNumeric(vRaw4) Then
          nForgentCutDown = CType(vRaw4, Single)
        End If
        'apply the cutdown price
        nForgentPrice = nForgentPrice + nForgentCutDown

        ' This flag lets the length scaling below apply to Forgent parts that took the
        ' cut-to-length path.
        bIsInForgentCutDown = True

      End If

      nCompPartPrice = nForgentPrice
      sPart = sForgentPart

    End If

    If Not bIsGlazingBeadKit And Not bIsStandardCompParts And Not sPart.Contains("OG LUG") Then
      ' Kits and "OG LUG" parts are never scaled by length. Forgent wood parts are scaled only
      ' after the cut-down path, and all other parts are scaled by feet.
      If (Not bIsComponentPartsWoodPartForgent) Or (bIsInForgentCutDown) Then
        nCompPartPrice = nCompPartPrice * nSizeLen1
      End If
    End If

    sRetDate = ""
    ' The radius surcharge applies to glazing bead, or to stops and extension jambs that are
    ' head/top pieces and whose profile contains neither SILL nor SIDE.
    Dim sRadiiGeometricUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "For Radius/Geometric Unit", True, sRetDate)

    blnIsRadius = False
    If sRadiiGeometricUnit = "Yes" Then
      If sPartCategory = "Glazing Bead" Then
        blnIsRadius = True
      ElseIf sPartCategory = "Stops" AndAlso (sPart.Contains("SILL") = False And sPart.Contains("SIDE") = False And sWhichPiece.Contains("Head/Top")) Then
        blnIsRadius = True
      ElseIf sPartCategory = "Extension Jambs" AndAlso (sPart.Contains("SILL") = False And sPart.Contains("SIDE") = False And sWhichPiece.Contains("Head/Top")) Then
        blnIsRadius = True
      End If

    End If

    If blnIsRadius Then
      ' The 134.0 is added after length scaling, so it is flat per piece. It is added before the
      ' quantity multiplication, so it applies once per unit.
      nCompPartPrice = nCompPartPrice + 134.0
    End If

    If sPart.Contains("2824") Then

      ' Only 2824 parts thicker than 1.0625 take the dimension-table factor for their class and
      ' thickness, with the result rounded to the nearest 0.1.
      If nProfileThickness > 1.0625 Then
        nCompPartPrice = CType(SharedLibrary.MathHelpers.Round(nCompPartPrice * oCommon.LookupPricingDim(sProfSize, "2", nProfileThickness, 0, nPriceCode, nPriceBookID), 0.1, GeneralMath.RoundDirection.Nearest), Single)
      End If

    End If

    'Not Needed for GB since this rounding already taking places for GB which is the only one that shows up on invoice.
    If Not bIsGlazingBeadKit And Not bIsStandardCompParts Then
      ' Non-kit prices are rounded to the nearest 0.05. Example: 12.37 becomes 12.35.
      nCompPartPrice = CType(SharedLibrary.MathHelpers.Round(nCompPartPrice, 1 / 20, GeneralMath.RoundDirection.Nearest), Single)
    End If


    '14.1 - CutDowns

    'lookup attrib code
    sRawAddn = ""
    nTotalUnitAdjustment = 0
    nUnitAdjustment = 0

    'check if we don't have the part for forgent
    If Not bIsComponentPartsWoodPartForgent And Not bIsStandardCompParts Then

      ' This check can set the flag but never clears the value set earlier from the length
      ' comparison. The checks below only clear it.
      If nPieceLength > 0 AndAlso nPieceLength <> vWidth Then
        bIsInteriorApplied = True
      End If

      '09/26/2014 - Rabbeted sections applied after profile width adjustments
      'Only certain PartCategory pricing codes even get this adjustment
      'Not rabbeted-Stops do not use profile width in their pricing
      If sRadius = "Yes" Then
        bIsInteriorApplied = False
      End If

      If (sPartCategory = "Exterior Casing" Or sPartCategory = "Interior Casing" Or sPartCategory = "Glazing Bead" Or sPartCategory = "Extension Jambs" Or sPartCategory = "Stops") Then
        bIsInteriorApplied = False
      End If


      If sPart.Contains("2859") Or sPart.Contains("2666") Then
        bIsInteriorApplied = False
      End If

      If vSpecies <> "Pine" Then
        bIsInteriorApplied = False
      End If

      ' The cutdown applies only to non-Forgent, non-kit Pine parts cut to length, outside the
      ' excluded categories, the radius case and parts 2859 and 2666.
      If bIsInteriorApplied Then
        sPart = "Cutdown"
        sLookupArg3 = "-"
        sLookupArg4 = "-"

        sRawAddn = CommonConstants.PK_LookupAttribute(oWindow, CType(351, String), sPart, CType(sLookupArg3, String), CType(sLookupArg4, String))

        If IsNumeric(sRawAddn) Then
          nUnitAdjustment = CType(sRawAddn, Single)
        End If


        ' The factor is applied as a markup. Example: price 20 with factor 1.15 gives an
        ' adjustment of 3.00, rounded to 0.05, so the price becomes 23.00.
        nTotalUnitAdjustment = nCompPartPrice * nUnitAdjustment - nCompPartPrice

        nTotalUnitAdjustment = CType(SharedLibrary.MathHelpers.Round(nTotalUnitAdjustment, 1 / 20, GeneralMath.RoundDirection.Nearest), Single)


        nCompPartPrice = nCompPartPrice + nTotalUnitAdjustment

      End If

    End If

    If bIsComponentPartsWoodPartForgent Then
      ' Forgent wood parts have a floor of 10 per piece, applied before the quantity.
      If nCompPartPrice < 10 Then
        nCompPartPrice = 10
      End If
    End If


    ' Example: 23.00 × 3 pieces gives 69.00.
    nTotalAdjustment = nCompPartPrice * nQty

    Return nTotalAdjustment
  End Function
  ''' <summary>
  ''' Prices a basement unit. Any nominal size other than "Oversized" is looked up by window width
  ''' and height, and "Oversized" uses a custom value. The two conditions are exclusive, so exactly
  ''' one source sets the price.
  ''' </summary>
  Private Function VinylBasementUnitPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
    Dim nPriceBookID As Integer
    Dim nPriceCode As WeltaRia.Data.PricingReturnCodes

    Dim nTotalPrice As Single = 0.0
    Dim nUnitPrice As Single = 0.0
    Dim sBasement As String
    Dim sRetDate As String = ""

    nPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

    sBasement = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, sRetDate)

    If sBasement <> "Oversized" Then
      nUnitPrice = DataAccess.LookupPricingDim("LatitudeBasementUnitPrices", "0", oWindow.Width, oWindow.Height, nPriceCode, nPriceBookID)
    End If

    If (sBasement = "Oversized") Then
      nUnitPrice = CSSharedFunctions.CustomValue("ReturnKVWPocketReplacementChargeUI", oCommon, oWindow)
    End If

    nTotalPrice = nUnitPrice

    Return nTotalPrice

  End Function
  ''' <summary>
  ''' Only glazing bead kits get a looked-up minimum charge. Any other window reaches End Function
  ''' and gets the default Single value, 0.
  ''' </summary>
  Private Function MinimumComponentPartsPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

    Dim nPriceBookID As Integer
    Dim nMinimumCharge As Single = 0.0
    Dim vKeyDescription As String = ""
    Dim sLookupArg3 As Object = "-"
    Dim sLookupArg4 As Object = "-"

    Dim bIsGlazingBeadKit As Boolean = CSSharedFunctions.CustomCondition("IsComponentPartsGlazingBead", oWindow)

    ' The back-end value of the "Pricing Lookup" answer is the key into the minimum charge table.
    Dim sPartDesc As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
    nPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

    If bIsGlazingBeadKit = True Then
      nMinimumCharge = DataAccess.LookupPricingAttr("Component Parts Minimum Charge 2017", "0", sPartDesc, "", nPriceBookID)

      Return nMinimumCharge
    End If


  End Function
End Class
