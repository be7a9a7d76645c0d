' Filters the door-hardware questions of a window configuration. It reads other questions' current
' back-end values and product-classification checks on the same window. Filter_DoorHandleType
' first decides whether static door handles are offered at all. It then picks a component series
' whose attribute lookup gates each answer, strips further answers by lock style, stile width and
' component hardware, and applies translation-time defaults.
' Filter_AdditionalHandleSetToSplitInt_ExtLook and Filter_AdditionalDoorHandleType read the Door
' Handle Type question's state, so their results depend on what it holds when they run.
Imports System
Imports System.Collections.Generic
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Parts of this object in other files:"
#End Region

#Region "Filter Methods for this Object:"
    ''' <summary>
    ''' Works in three stages: a chain of independent rules that can only turn AllowStaticDH from
    ''' "Yes" to "No"; when it is still "Yes", a series-based visibility pass over the answers; then
    ''' hiding, defaulting and validation steps that run whatever the earlier outcome. ByRef lets
    ''' the question be changed in place, and a Nothing question ends the method before anything is
    ''' read.
    ''' </summary>
    Private Sub Filter_DoorHandleType(ByVal SourceWindow As AWindow, ByRef DoorHandleType As Question)
        If DoorHandleType Is Nothing Then Exit Sub

        ' A one-way flag: every rule below only sets it to "No", so the order of those rules does
        ' not change the outcome, and any single match is enough to skip the series pass.
        Dim AllowStaticDH As String = "Yes"
        ' Collects answer names during filtering; the list is handed to ValidateInternalAnswers at
        ' the end together with the question.
        Dim InternalAnswers As New List(Of String)

        'Get values
        Dim SpecialtyHardwareType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        Dim DoorStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim DoorHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True)
        'Unit Information
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim ComponentHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        Dim Hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim HingeSide As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        ' Declared Object, so the comparisons with strings further down are resolved at run time
        ' rather than as typed string comparisons.
        Dim PocketType As Object = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True)
        Dim FactoryInstallIntoAnotherLine As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Factory Install Into Another Line", True)

        Dim ExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsFSCExtDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim LiftAndSlide As Boolean = CC_IsLiftandSlide(SourceWindow)
        Dim MultSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim slidedoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim IsFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim SingManual As Boolean = CC_IsSingleManual(SourceWindow)
        Dim DoubManual As Boolean = CC_IsDoubleManual(SourceWindow)
        Dim AllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim Under3_38 As Boolean = CC_IsUnder338Stile(SourceWindow)
        Dim OnDev As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim INTERNALUser As Boolean = CC_IsInternal(SourceWindow)
        Dim ComPartHDWType As Boolean = CC_IsComponentPartsHardware(SourceWindow)
        Dim Ultra As Boolean = CC_IsUltra(SourceWindow)
        Dim Heritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim Vinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim FS4500 As Boolean = CC_Is4500(SourceWindow)
        Dim VistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim VistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim PivotDoor As Boolean = CC_IsPivotDoor(SourceWindow)
        Dim IsVivante As Boolean = CC_IsVivante(SourceWindow)
        Dim CornerSection As Boolean = CC_IsCornerSection(SourceWindow)
        Dim VentingSidelite As Boolean = CC_IsVentingSidelite(SourceWindow)

        Dim FDWOnly As Boolean = False
        Dim FDWSashOnly As Boolean = False
        ' Both flags are passed ByRef and filled by the call; only FDWSashOnly is consulted below,
        ' as an alternative way to pass the unit-type rule.
        GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, FDWOnly, FDWSashOnly)


        'Optional Rule on ln 1229 - Hide when = Multi/Single/No Lock
        If (DoorStyle = "Multi-Point Prep" Or DoorStyle = "Electronic Multi-Point Prep" Or DoorStyle = "Single Point Prep") And MultSlide = False Or DoorStyle.Contains("No Lock") Then
            ' The condition above groups as (prep style And not multi-slide) Or contains "No
            ' Lock", because And binds tighter than Or in VB. So a "No Lock" style blocks static
            ' handles even on a multi-slide unit, while the three prep styles block them only off
            ' multi-slide.
            AllowStaticDH = "No"
        End If

        'Reel for Advantage filtering
        If SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            ' Any series name containing "Advantage" blocks static handles regardless of the other
            ' settings.
            AllowStaticDH = "No"
        End If
        'End Advantage filtering

        'ln 3605 - Vinyl Folding Doors that have active sills dont offer static DH
        If IsFoldingDoor And SingManual = False And DoubManual = False And VistaLuxeAL = False Then
            ' A folding door blocks static handles unless it is single manual, double manual or
            ' VistaLuxeAL.
            AllowStaticDH = "No"
        End If


        'Do not offer static door handles on Sliding Doors
        If slidedoor = True And FS4500 = False Then
            ' Together with the 4500 rule below, sliding and 4500 must coincide: a sliding door
            ' that is not 4500 and a 4500 unit that is not sliding both end up "No".
            AllowStaticDH = "No"
        End If

        If LiftAndSlide = True Then
            AllowStaticDH = "No"
        End If

        If FS4500 = True And slidedoor = False Then
            AllowStaticDH = "No"
        End If

        If VentingSidelite = True And Hinging = "Outswing" Then
            ' A venting sidelite is blocked only when its operation is "Outswing"; other
            ' operations pass this rule.
            AllowStaticDH = "No"
        End If

        ' Splits on the 4500 sliding-door case: other units must pass a unit-type test, while 4500
        ' sliding doors use an attribute lookup for partial sash orders.
        If Not (FS4500 And slidedoor) Then
            ' Example: UnitType "Sash Only", SubUnitType "Left", FactoryInstallIntoAnotherLine
            ' "No" and FDWSashOnly False fails the inner test. Unless the unit is component-parts
            ' hardware, multi-slide or Vivante, static handles are then blocked. The same sash
            ' with FactoryInstallIntoAnotherLine "Yes" passes.
            If Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or (UnitType = "Sash Only" And (SubUnitType = "All" Or (SubUnitType <> "All" And FactoryInstallIntoAnotherLine = "Yes"))) Or FDWSashOnly) And ComPartHDWType = False And MultSlide = False And IsVivante = False Then
                AllowStaticDH = "No"
            End If
        Else
            Dim strFDWSwitch As String = ""
            If UnitType = "Sash Only" And SubUnitType <> "All" Then
                ' Looked up only for a partial sash order; for any other unit it stays "" and the
                ' sub-unit clause below cannot match. The result must be exactly "Active" for a
                ' sash-only order whose sub unit is not "All" to keep static handles.
                strFDWSwitch = PK_LookupAttribute(SourceWindow, "288", HingeSide, SubUnitType, "-")
            End If
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or (UnitType = "Sash Only" And (SubUnitType = "All" Or (SubUnitType <> "All" And strFDWSwitch = "Active"))) Then
            Else
                ' The Then branch above is empty: allowed cases fall through unchanged and only
                ' the Else blocks.
                AllowStaticDH = "No"
            End If
        End If
        If MultSlide = True And (DoorStyle = "" Or Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Frame Only")) Then
            ' A multi-slide unit needs a non-empty door hardware style and one of the four listed
            ' unit types; Sill Only or any other type blocks it.
            AllowStaticDH = "No"
        End If

        If AllStat = True Then
            AllowStaticDH = "No"
        End If

        If DoorStyle.Contains("Custom") Then
            AllowStaticDH = "No"
        End If

        If ExteriorDoor = True And CornerSection = True Then
            AllowStaticDH = "No"
        End If

        ' Sill-only orders never offer static handles, even if every earlier rule passed.
        If UnitType = "Sill Only" Then AllowStaticDH = "No"

        'End Optional Rule on ln 1229

        If AllowStaticDH = "Yes" Then
            ' Only this branch makes the question visible. When a rule blocked static handles, the
            ' method leaves the question's visibility as it was and goes straight on to the later
            ' steps.
            DoorHandleType.Visible = True
            'Set ComponentSeries equal to nothing
            'Begin overall ComponentSeries - starts ln381
            Dim ComponentSeries As String = ""
            ' Holds the attribute "324" lookup result for each answer in the loop below; only the
            ' exact text "True" shows an answer.
            Dim Att296Value As String = ""
            ' The first matching branch wins, so the order of this chain sets priority. For
            ' example, a VistaLuxeAL pivot door gets "VLAL1", not a PVT series, and a VistaLuxe
            ' folding door takes the folding branch, never the plain VistaLuxe one.
            If FS4500 And slidedoor Then
                If IsFSCSlidingDoor = True Then
                    ComponentSeries = "4500SP"
                Else
                    ComponentSeries = "4500SPNH"
                End If


            ElseIf VistaLuxeAL = True Then
                ComponentSeries = "VLAL1"
            ElseIf PivotDoor = True And VistaLuxeAL = False Then
                If DoorStyle = "Full Length Lock Pull" Then
                    ComponentSeries = "PVT"
                Else
                    ComponentSeries = "PVT-XD"
                    ' On pivot doors other than Full Length Lock Pull, VistaLuxe units add three
                    ' names to the internal list.
                    If VistaLuxe Then
                        InternalAnswers.Add("Toronto")
                        InternalAnswers.Add("Verona")
                        InternalAnswers.Add("Munchen")
                    End If
                End If
            ElseIf Ultra And IsFSCExtDoor Then
                ComponentSeries = "FSC-XD"
            ElseIf IsFoldingDoor Then

                ' An empty colour or "Specify Colors" falls back to the generic XD series; any
                ' other colour is appended, so "Bright Brass" gives "FD-Bright Brass".
                If DoorHardwareColor = "" Or DoorHardwareColor = "Specify Colors" Then
                    ComponentSeries = "XD"
                Else
                    ComponentSeries = "FD-" & DoorHardwareColor
                End If

                If VistaLuxe Then
                    InternalAnswers.Add("Toronto")
                    InternalAnswers.Add("Verona")
                    InternalAnswers.Add("Munchen")
                    InternalAnswers.Add("Boulder")
                    InternalAnswers.Add("Bristol")
                    InternalAnswers.Add("Cody")
                    InternalAnswers.Add("Concord")
                    InternalAnswers.Add("Kensington")
                    InternalAnswers.Add("Richland")
                    ' Two more names join the internal list only when the colour is exactly
                    ' "Bright Brass".
                    If DoorHardwareColor = "Bright Brass" Then
                        InternalAnswers.Add("Lakeshore")
                        InternalAnswers.Add("Santa Monica")
                    End If
                End If

            ElseIf MultSlide = True Then
                ' The exact prep styles are tested before the Contains tests, since "Multi-Point
                ' Prep" also contains "Multi-Point" and would otherwise land in the MS-MPT branch.
                ' Example: "Dual Point Prep" with a pocket value other than "No Pocket(s)" or ""
                ' maps to "MS-SPT-Prep"; with "No Pocket(s)" it maps to "MS-DPT-Prep".
                If DoorStyle = "Multi-Point Prep" Then
                    ComponentSeries = "MS-MPT-Prep"
                ElseIf DoorStyle = "Single Point Prep" Then
                    ComponentSeries = "MS-SPT-Prep"
                ElseIf DoorStyle = "Dual Point Prep" And Not (PocketType = "No Pocket(s)" Or PocketType = "") Then
                    ComponentSeries = "MS-SPT-Prep"
                ElseIf DoorStyle = "Dual Point Prep" Then
                    ComponentSeries = "MS-DPT-Prep"
                ElseIf DoorStyle.Contains("Multi-Point") And UnitType = "Sash Only" And SubUnitType <> "All" Then
                    ' Partial sash orders (Sash Only with a sub unit other than "All") get the
                    ' series ending in "-S", and these tests come before the whole-unit ones.
                    ComponentSeries = "MS-MPT-S"
                ElseIf (DoorStyle.Contains("Single Point") Or DoorStyle.Contains("Dual Point")) And Not (PocketType = "No Pocket(s)" Or PocketType = "") And UnitType = "Sash Only" And SubUnitType <> "All" Then
                    ComponentSeries = "MS-SPT-S"
                ElseIf (DoorStyle.Contains("Single Point") Or DoorStyle.Contains("Dual Point")) And UnitType = "Sash Only" And SubUnitType <> "All" Then
                    ComponentSeries = "MS-DPT-S"
                ElseIf DoorStyle.Contains("Multi-Point") Then
                    ComponentSeries = "MS-MPT"
                ElseIf DoorStyle.Contains("Single Point") Then
                    ComponentSeries = "MS-SPT"
                ElseIf DoorStyle.Contains("Dual Point") And Not (PocketType = "No Pocket(s)" Or PocketType = "") Then
                    ComponentSeries = "MS-Flush"
                ElseIf DoorStyle.Contains("Dual Point") Then
                    ' If no branch matches, ComponentSeries stays "" and the series pass below is
                    ' skipped, leaving answer visibility unchanged.
                    ComponentSeries = "MS-DPT-MAD"
                End If
                ' Every multi-slide unit adds this name, whatever series was chosen.
                InternalAnswers.Add("Flush w/o Keyed Cylinder")

                If Not DoorHandleType.CurrentAnswer Is Nothing Then
                    If DoorHandleType.CurrentAnswer.BackendName = "Flush w/o Keyed Cylinder" Then
                        ' A current answer of "Flush w/o Keyed Cylinder" is marked
                        ' AnsweredBy.Default.
                        DoorHandleType.AnsweredBy = AnsweredBy.Default
                    End If
                End If

            ElseIf VistaLuxe Then
                ComponentSeries = "XD"
                InternalAnswers.Add("Toronto")
                InternalAnswers.Add("Verona")
                InternalAnswers.Add("Munchen")
                InternalAnswers.Add("Boulder")
                InternalAnswers.Add("Bristol")
                InternalAnswers.Add("Cody")
                InternalAnswers.Add("Concord")
                InternalAnswers.Add("Kensington")
                InternalAnswers.Add("Richland")
            ElseIf Vinyl Then
                ComponentSeries = "Vinyl"
            ElseIf VentingSidelite Then
                ComponentSeries = "SL"
            ElseIf IsVivante Then
                ComponentSeries = "ARI"
            Else
                ' Every non-multi-slide unit ends with a non-empty series, so ComponentSeries can
                ' be "" only through the multi-slide chain.
                ComponentSeries = "XD"
            End If 'end If-Then conditional on ln 381

            'Loop through each Answer that is valid for this Series from Hardware Setting Per Series 
            If Not ComponentSeries = "" Then
                ' Hiding everything first means the series lookup alone decides what shows: an
                ' answer is visible after the loop only if the lookup for its back-end name under
                ' ComponentSeries returns "True".
                DoorHandleType.HideAllAnswers()
                For Each AFinDHT As Answer In DoorHandleType.Answers
                    Att296Value = PK_LookupAttribute(SourceWindow, "324", ComponentSeries, AFinDHT.BackendName, "-")
                    If Att296Value = "True" Then
                        AFinDHT.Visible = True
                        ' Help images change only for flush keyed-cylinder answers that passed the
                        ' lookup, and the Dual Point test is checked before Single Point.
                        If DoorStyle.Contains("Dual Point") And AFinDHT.BackendName.Contains("Flush w/ Keyed Cylinder") Then
                            AFinDHT.HelpImage = "QA\Milenix\Images\Hardware\FlushPullHandle.jpg"
                        ElseIf DoorStyle.Contains("Single Point") And AFinDHT.BackendName.Contains("Flush w/ Keyed Cylinder") Then
                            AFinDHT.HelpImage = "QA\Milenix\Images\Hardware\AccurateFlushHandle.gif"
                        End If
                        ' On VistaLuxeAL, Dallas is hidden again for folding doors; otherwise it
                        ' keeps a VistaLuxeAL-specific image.
                        If AFinDHT.DisplayName = "Dallas" And VistaLuxeAL Then
                            If IsFoldingDoor Then
                                AFinDHT.Visible = False
                            Else
                                AFinDHT.HelpImage = "QA\Milenix\Images\Hardware\VLALDallasDoor.jpg"
                            End If
                        End If

                    End If

                    ' Added for every answer whose display name contains "Purity", whether or not
                    ' the lookup showed it.
                    If AFinDHT.DisplayName.Contains("Purity") Then
                        InternalAnswers.Add(AFinDHT.DisplayName.ToString)
                    End If
                Next

                'Reel for Heritage Door Handles
            End If

            'Begin logic to restrict Guts for Impact & Hurricane Entry Door Hinging with PTU or Heritage unit
            If Hinging = "Outswing" And (Ultra Or Heritage) And (HingeSide = "AL" Or HingeSide = "AR") And (SpecialtyHardwareType.Contains("Impact") Or SpecialtyHardwareType.Contains("Hurricane")) Then
                ' Re-shows this guts-only answer after the series pass, even if the lookup hid it.
                ' This applies to outswing Ultra or Heritage units hinged AL or AR whose
                ' performance value contains Impact or Hurricane. The Nothing check covers a
                ' question that lacks this answer.
                If Not DoorHandleType.Answers.Item("No Handle - Guts Only - No Prep - Stat. Appearance") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Guts Only - No Prep - Stat. Appearance").Visible = True
                End If
            End If
        End If
        'End logic to restrict Guts for Impact & Hurricane Entry Door Hinging
        If Under3_38 And Hinging = "Outswing" Then
            ' From here on the hiding steps run whether or not static handles were allowed, and
            ' they can only hide answers. Narrow stiles hide Munchen only when outswing, but hide
            ' the six names below for any operation.
            If Not DoorHandleType.Answers.Item("Munchen") Is Nothing Then
                DoorHandleType.Answers.Item("Munchen").Visible = False
            End If
        End If
        If Under3_38 Then
            If Not DoorHandleType.Answers.Item("Boulder") Is Nothing Then
                DoorHandleType.Answers.Item("Boulder").Visible = False
            End If

            If Not DoorHandleType.Answers.Item("Richland") Is Nothing Then
                DoorHandleType.Answers.Item("Richland").Visible = False
            End If

            If Not DoorHandleType.Answers.Item("Concord") Is Nothing Then
                DoorHandleType.Answers.Item("Concord").Visible = False
            End If
            'Cody
            If Not DoorHandleType.Answers.Item("Cody") Is Nothing Then
                DoorHandleType.Answers.Item("Cody").Visible = False
            End If
            'Bristol
            If Not DoorHandleType.Answers.Item("Bristol") Is Nothing Then
                DoorHandleType.Answers.Item("Bristol").Visible = False
            End If
            'Kensington
            If Not DoorHandleType.Answers.Item("Kensington") Is Nothing Then
                DoorHandleType.Answers.Item("Kensington").Visible = False
            End If


        End If

        ' Electronic multi-point styles hide the same six names plus Lakeshore and Santa Monica.
        ' The block after this then hides eight more names for any style containing neither
        ' Multi-Point nor Single Point, and for every Electronic style.
        If DoorStyle.Contains("Electronic Multi-Point") Then
            'Boulder
            If Not DoorHandleType.Answers.Item("Boulder") Is Nothing Then
                DoorHandleType.Answers.Item("Boulder").Visible = False
            End If
            'Richland
            If Not DoorHandleType.Answers.Item("Richland") Is Nothing Then
                DoorHandleType.Answers.Item("Richland").Visible = False
            End If
            'Concord
            If Not DoorHandleType.Answers.Item("Concord") Is Nothing Then
                DoorHandleType.Answers.Item("Concord").Visible = False
            End If
            'Cody
            If Not DoorHandleType.Answers.Item("Cody") Is Nothing Then
                DoorHandleType.Answers.Item("Cody").Visible = False
            End If
            'Bristol
            If Not DoorHandleType.Answers.Item("Bristol") Is Nothing Then
                DoorHandleType.Answers.Item("Bristol").Visible = False
            End If
            'Kensington
            If Not DoorHandleType.Answers.Item("Kensington") Is Nothing Then
                DoorHandleType.Answers.Item("Kensington").Visible = False
            End If
            'Lakeshore
            If Not DoorHandleType.Answers.Item("Lakeshore") Is Nothing Then
                DoorHandleType.Answers.Item("Lakeshore").Visible = False
            End If
            'Santa Monica
            If Not DoorHandleType.Answers.Item("Santa Monica") Is Nothing Then
                DoorHandleType.Answers.Item("Santa Monica").Visible = False
            End If
        End If

        'End logic to restrict Munchen for Direct Set 3.38 Entry Door Hinging
        'Reel for Venting Sidelite logic to restrict Munchen with Outswing Hinging
        'Reel for Venting Sidelite logic to restrict Boulder, Richland, Concord, Cody, Bristol, Kensington

        If Not (DoorStyle.Contains("Multi-Point") Or DoorStyle.Contains("Single Point")) Or DoorStyle.Contains("Electronic") Then
            'Meridian
            DoorHandleType.Answers.SetVisible(False, "Meridian")
            'Atlas
            DoorHandleType.Answers.SetVisible(False, "Atlas")
            'Apollo
            DoorHandleType.Answers.SetVisible(False, "Apollo")
            'Colonial
            DoorHandleType.Answers.SetVisible(False, "Colonial")
            'Churchill
            DoorHandleType.Answers.SetVisible(False, "Churchill")
            'Hampton
            DoorHandleType.Answers.SetVisible(False, "Hampton")
            'Bauhaus
            DoorHandleType.Answers.SetVisible(False, "Bauhaus")
            'Chester
            DoorHandleType.Answers.SetVisible(False, "Chester")
        End If

        If MultSlide = True And DoorStyle.Contains("Multi-Point") Then
            Dim ValidComHardSelection As Boolean = False
            ' Only multi-slide multi-point units whose lock stile passes
            ' IsMultiSlideLockStileUnder4n9 lose the four flush answers below.
            If IsMultiSlideLockStileUnder4n9(SourceWindow) Then
                ValidComHardSelection = True
            End If
            If ValidComHardSelection = True Then
                'Flush w/o Keyed Cylinder
                If Not DoorHandleType.Answers.Item("Flush w/o Keyed Cylinder") Is Nothing Then
                    DoorHandleType.Answers.Item("Flush w/o Keyed Cylinder").Visible = False
                End If
                'Flush w/ Keyed Cylinder
                If Not DoorHandleType.Answers.Item("Flush w/ Keyed Cylinder") Is Nothing Then
                    DoorHandleType.Answers.Item("Flush w/ Keyed Cylinder").Visible = False
                End If
                If Not DoorHandleType.Answers.Item("No Handle - Prep for Flush - Guts Only") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Prep for Flush - Guts Only").Visible = False
                End If
                If Not DoorHandleType.Answers.Item("No Handle - Prep for Flush") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Prep for Flush").Visible = False
                End If
            End If
        End If

        If ComPartHDWType Then
            ' For component-parts hardware, a Handleset or Dummy Handle order hides the four
            ' guts-only answers.
            If ComponentHardware = "Handleset" Or ComponentHardware = "Dummy Handle" Then
                If Not DoorHandleType.Answers.Item("No Handle - Guts Only") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Guts Only").Visible = False
                End If
                If Not DoorHandleType.Answers.Item("No Handle - Guts Only - No Prep - Stat. Appearance") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Guts Only - No Prep - Stat. Appearance").Visible = False
                End If
                If Not DoorHandleType.Answers.Item("No Handle - Prep for Lever - Guts Only") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Prep for Lever - Guts Only").Visible = False
                End If
                If Not DoorHandleType.Answers.Item("No Handle - Prep for Flush - Guts Only") Is Nothing Then
                    DoorHandleType.Answers.Item("No Handle - Prep for Flush - Guts Only").Visible = False
                End If
            End If

            'Begin logic to collapse folding Door Handle Type question
            If IsFoldingDoor And Not (ComponentHardware = "Handleset") Then
                If Not DoorHandleType Is Nothing Then
                    ' A folding door with component-parts hardware other than Handleset hides the
                    ' whole question, overriding the Visible = True set earlier.
                    DoorHandleType.Visible = False
                End If
            End If
            'End logic to collapse folding Door Handle Type question
        End If

        ' Due to the fact that the EntryDoorHingeSide on S3 does not come through during translation if the H.S. Question
        '           is not visible within the window, we need to default the Door Handle Type answer. 
        If Not DoorHandleType Is Nothing Then
            ' Runs after the hiding steps and sets the current answer directly, without checking
            ' that answer's visibility; the trailing argument is False here, where the other reads
            ' pass True.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", False) = "Guts Only" AndAlso Not DoorHandleType.Answers.Item("No Handle - Guts Only") Is Nothing Then
                DoorHandleType.CurrentAnswer = DoorHandleType.Answers.Item("No Handle - Guts Only")
            End If
        End If

        ' Each block below runs only when QATranslate_IsTranslateAllowed passes for its number.
        ' Here a multi-slide, non-VistaLuxe unit whose answer is Flush w/ Keyed Cylinder has that
        ' answer marked as a default.
        If QATranslate_IsTranslateAllowed(SourceWindow, 21) Then
            If MultSlide And Not VistaLuxe Then
                If Not DoorHandleType.CurrentAnswer Is Nothing Then
                    If DoorHandleType.CurrentAnswerBackendName = "Flush w/ Keyed Cylinder" Then
                        DoorHandleType.AnsweredBy = AnsweredBy.Default
                    End If
                End If
            End If
        End If
        If QATranslate_IsTranslateAllowed(SourceWindow, 43) Then
            If VistaLuxeAL Then
                If Not DoorHandleType.CurrentAnswer Is Nothing Then
                    If DoorHandleType.CurrentAnswerBackendName = "Purity - Design" Then
                        DoorHandleType.AnsweredBy = AnsweredBy.Default
                    End If
                End If
            End If
        End If
        If QATranslate_IsTranslateAllowed(SourceWindow, 49) Then
            If FS4500 And slidedoor Then
                ' On a 4500 sliding door, "Matte Black" or "Satin Nickel - PVD" selects Signature,
                ' and "Lock/Keeper - No Handle" selects the answer of the same name. Any other
                ' colour leaves the answer alone. Each selection is marked AnsweredBy.Default.
                Dim DoorHardwareColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)
                If DoorHardwareColorValue = "Matte Black" Or DoorHardwareColorValue = "Satin Nickel - PVD" Then
                    If Not DoorHandleType.Answers.Item("Signature") Is Nothing Then
                        DoorHandleType.CurrentAnswer = DoorHandleType.Answers.Item("Signature")
                        DoorHandleType.AnsweredBy = AnsweredBy.Default
                    End If
                ElseIf DoorHardwareColorValue = "Lock/Keeper - No Handle" Then
                    If Not DoorHandleType.Answers.Item("Lock/Keeper - No Handle") Is Nothing Then
                        DoorHandleType.CurrentAnswer = DoorHandleType.Answers.Item("Lock/Keeper - No Handle")
                        DoorHandleType.AnsweredBy = AnsweredBy.Default
                    End If
                End If
            End If
        End If
        If QATranslate_IsTranslateAllowed(SourceWindow, 62) Then
            If LiftAndSlide And Not VistaLuxeAL Then
                ' Copies the Handle Style question's back-end answer across when Door Handle Type
                ' has an answer under that key. Each lookup on the way is checked for Nothing, so
                ' a missing group, question or answer skips the copy.
                Dim HardwareAccessoriesGroup As QuestionGroup = SourceWindow.QuestionGroups.Item("Hardware-Accessories")
                If Not HardwareAccessoriesGroup Is Nothing Then
                    Dim HandleStyleQuestion As Question = HardwareAccessoriesGroup.Questions.Item("Handle Style")
                    If Not HandleStyleQuestion Is Nothing Then
                        If Not HandleStyleQuestion.CurrentAnswer Is Nothing Then
                            If Not DoorHandleType.Answers(HandleStyleQuestion.CurrentAnswerBackendName) Is Nothing Then
                                DoorHandleType.CurrentAnswer = DoorHandleType.Answers(HandleStyleQuestion.CurrentAnswerBackendName)
                                DoorHandleType.AnsweredBy = AnsweredBy.Default
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Called in this order: the collected internal names first, then ValidateCurrentQuestion
        ' on the question in its final state here.
        ValidateInternalAnswers(SourceWindow, DoorHandleType, InternalAnswers)

        ValidateCurrentQuestion(DoorHandleType, SourceWindow)
    End Sub
    ''' <summary>
    ''' Hides the question unless the model is exactly "Complementary Forgent - Glastra" and Door
    ''' Handle Type has a back-end value without "No Handle"; it never sets it visible. It reads
    ''' Door Handle Type's current value, so the result reflects whatever that question holds at
    ''' call time. Validation is called with Nothing in place of the window.
    ''' </summary>
    Private Sub Filter_AdditionalHandleSetToSplitInt_ExtLook(ByVal SourceWindow As AWindow, ByRef AdditionalHandleSetToSplitInt_ExtLook As Question)
        If AdditionalHandleSetToSplitInt_ExtLook Is Nothing Then Exit Sub

        Dim ModelType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim HandleSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)

        If ModelType <> "Complementary Forgent - Glastra" Or HandleSeries = "" Or HandleSeries.Contains("No Handle") Then AdditionalHandleSetToSplitInt_ExtLook.Visible = False

        ValidateCurrentQuestion(AdditionalHandleSetToSplitInt_ExtLook, Nothing)
    End Sub
    ''' <summary>
    ''' Shows the additional question only when the split answer is "Yes", then mirrors each visible
    ''' Door Handle Type answer onto it by the text Answer.ToString yields. It only turns answers
    ''' on, so nothing is hidden here, and both questions must be non-Nothing.
    ''' </summary>
    Private Sub Filter_AdditionalDoorHandleType(ByVal SourceWindow As AWindow, ByRef AdditionalDoorHandleType As Question, ByRef DoorHandleType As Question)
        If AdditionalDoorHandleType Is Nothing Then Exit Sub
        If DoorHandleType Is Nothing Then Exit Sub

        Dim DoorHandleTypeAnswerList As List(Of String)

        Dim HandleSetsToSplit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Handle Set(s) to Split Int/Ext Look", True)
        If HandleSetsToSplit = "Yes" Then
            AdditionalDoorHandleType.Visible = True

            DoorHandleTypeAnswerList = New List(Of String)
            'Set list of current DHT answers to visible question list
            For Each AnswerAfterSwitching As Answer In DoorHandleType.Answers
                ' Uses Door Handle Type's visibility at call time, so the result reflects whatever
                ' filtering that question has received before this call.
                If AnswerAfterSwitching.Visible = True Then
                    DoorHandleTypeAnswerList.Add(AnswerAfterSwitching.ToString)
                End If
            Next

            For Each StaticAnswerName As String In DoorHandleTypeAnswerList
                AdditionalDoorHandleType.Answers.SetVisible(True, StaticAnswerName)
            Next
        End If

        ' Validation also runs when the split answer is not "Yes"; in that case this method leaves
        ' visibility untouched.
        ValidateCurrentQuestion(AdditionalDoorHandleType, SourceWindow)
    End Sub

#End Region

#Region "PopulateComboBox Methods for this Object:"

#End Region

End Class
