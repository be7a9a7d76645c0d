' Filters which answers are offered for the K-door panel questions (panel type, panel with glass,
' decorative glass design, panel grain and panel style) for one window, each step narrowing the
' next. Control runs in a fixed order. Each question's visible answers come from attribute rows
' matched on the back-end values already chosen upstream. Special cases then hide or force
' answers, the question is validated, and its value is read to build the next query. When the
' current style is a mapped style design, a looked-up "::" string supplies a preset for each
' question. One TempTable is refilled by every query.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
 Inherits WeltaRia.VSAPKLibrary

#Region " K-Doors Filtering Functions "

 Private Sub FilterKDoorPanels(ByVal SourceWindow As WeltaRia.AWindow, ByRef PanelType As WeltaRia.Question, ByRef PanelWithGlass As WeltaRia.Question, ByRef DecorativeGlassDesign As WeltaRia.Question, ByRef PanelGrain As WeltaRia.Question, ByRef PanelStyle As WeltaRia.Question, ByRef SashMaterial As WeltaRia.Question)

   ' SashMaterial is not part of this guard. If any of the other five questions is missing,
   ' nothing at all is changed.
   If (PanelType Is Nothing Or PanelWithGlass Is Nothing Or DecorativeGlassDesign Is Nothing Or PanelGrain Is Nothing Or PanelStyle Is Nothing) Then Exit Sub


   ' Every flag and back-end value is read once, before any question is changed. All later
   ' branches therefore see the window as it was on entry, except the values that are deliberately
   ' re-read after each validation.
   Dim ExteriorDoor, IsComponentPartsGlazingBead, IsComponentPartsSaddle, IsComponentPartsPDLKit, IsCornerSection, IsCGImyQ, IsNewKDoor, IsInternal, bIsUserOnDevServer As Boolean
   Dim TempTable As DataTable
   Dim TempRow As DataRow
   Dim ModelAttrValue, ModelAttr3, DesignModelName, DesignModelValue As String
   Dim TempAnswer As Answer
   ' Style keys collected for the final ValidateInternalAnswers call. Nothing else reads this
   ' list.
   Dim keystoremove As New System.Collections.Generic.List(Of String)

   Dim PanelsWithoutGlass(), PanelWithGlassOptions() As String
   Dim DecorativeGlassOptions() As String
   Dim PanelGrainOptions() As String
   Dim PanelStyleOptions() As String
   Dim StyleDesign, StyleColonSeparated As String
   Dim PanelsWithoutGlassAnswer, PanelWithGlassAnswer, DecorativeGlassAnswer, PanelGrainAnswer, PanelStyleAnswer As String


   IsNewKDoor = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
   ExteriorDoor = CC_IsExteriorDoor(SourceWindow)
   IsInternal = CC_IsInternal(SourceWindow)
   bIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
   IsComponentPartsGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)
   IsComponentPartsSaddle = CC_IsComponentPartsSaddle(SourceWindow)
   IsComponentPartsPDLKit = CC_IsComponentPartsPDLKit(SourceWindow)
   IsCornerSection = CC_IsCornerSection(SourceWindow)
   IsCGImyQ = CC_IsCGImyQ(SourceWindow)
   Dim SashMaterialValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
   Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
   Dim HingingValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

   '************
   'Panel Style
   '************

   If SashMaterialValue = "Fiberglass" And IsCGImyQ Then
     ' This branch is tested first, so a fiberglass window for which CC_IsCGImyQ is true gets
     ' exactly one visible style. None of the other four questions is touched. When neither branch
     ' matches, the routine changes nothing.
     PanelStyle.Visible = True
     PanelStyle.HideAllAnswers()
     PanelStyle.Answers.SetVisible(True, "1 Lite Over Pet Portal")
     If PanelStyle.Answers("1 Lite Over Pet Portal") IsNot Nothing Then PanelStyle.Answers("1 Lite Over Pet Portal").HelpImage = "QA\K-Door Styles\Fiberglass-Standard-Glass-Door-SS-2-sm.jpg"
     ValidateCurrentQuestion(PanelStyle, SourceWindow)
   ElseIf IsNewKDoor And ExteriorDoor And (SashMaterialValue = "Fiberglass" Or SashMaterialValue.Contains("Steel")) And (UnitTypeValue = "Complete Unit" Or UnitTypeValue = "Mull Kit" Or UnitTypeValue = "Sash Only" Or UnitTypeValue = "Glass Only" Or UnitTypeValue = "Astragal Only" Or UnitTypeValue = "Sill Only" Or IsComponentPartsGlazingBead Or IsComponentPartsSaddle Or IsComponentPartsPDLKit) Then

     ' This branch is reached for a new K-door exterior door whose sash is "Fiberglass" or any
     ' material containing "Steel", with one of the listed unit types or component parts.
     ' StyleDesign stays empty when no style is chosen yet, so the mapped-style test below is then
     ' false.
     StyleDesign = ""

     If PanelStyle.CurrentAnswer IsNot Nothing Then StyleDesign = PanelStyle.CurrentAnswerBackendName

     ' Defaults for the five preset fields. "NA" means no preset, and each later preset step
     ' checks for it, except the style step, which falls back to "Undecided".
     PanelsWithoutGlassAnswer = "NA"
     DecorativeGlassAnswer = "NA"
     PanelWithGlassAnswer = "NA"
     PanelGrainAnswer = "NA"
     PanelStyleAnswer = "Undecided"

     ' In VB, And binds tighter than Or. So the test reads (starts with "F" and is neither "Full
     ' Lite" nor "Full Panel") or equals "ASL-DS". For example, "F21" and "ASL-DS" pass, while
     ' "Full Lite" fails. The same test is repeated before every preset below.
     If StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS" Then

       ' Looks up a "::"-separated string of up to five preset answers for this style design, in
       ' the order panel type, panel with glass, decorative glass, grain and style. An empty
       ' result leaves every default in place.
       StyleColonSeparated = CommonConstants.PK_LookupAttribute(SourceWindow, "363", StyleDesign, "-", "-")

       If StyleColonSeparated <> "" Then
         PanelsWithoutGlass = Split(StyleColonSeparated, "::")
         ' Each field that is present is read. For "Standard::No Glass" (UBound 1) fields 0 and
         ' 1 are taken. Any field not present keeps its "NA" or "Undecided" default.
         If UBound(PanelsWithoutGlass) >= 0 Then PanelsWithoutGlassAnswer = PanelsWithoutGlass(0)
         If UBound(PanelsWithoutGlass) >= 1 Then PanelWithGlassAnswer = PanelsWithoutGlass(1)
         If UBound(PanelsWithoutGlass) >= 2 Then DecorativeGlassAnswer = PanelsWithoutGlass(2)
         If UBound(PanelsWithoutGlass) >= 3 Then PanelGrainAnswer = PanelsWithoutGlass(3)
         If UBound(PanelsWithoutGlass) >= 4 Then PanelStyleAnswer = PanelsWithoutGlass(4)
       End If

     End If

     TempTable = Nothing : TempRow = Nothing

     Dim SQLString As String = "SELECT Attr2 FROM Attributes WHERE "
     ' Single quotes are doubled so the value stays inside the SQL literal. The surrounding %
     ' makes this a substring match on Attr1.
     SQLString = SQLString & "Attr1 like '%" & Replace(SashMaterialValue, "'", "''") & "%'"
     SQLString = SQLString & " AND GroupID = 359"

     FillAttributeDataset(SQLString, TempTable)

     PanelType.Visible = True
     PanelType.HideAllAnswers()
     ' An answer becomes visible if any row matches it, and the loops never hide one again. A
     ' row's Attr2 must hold at least two "::" fields, and field 0 is compared with the answer's
     ' back-end name.
     For Each TempAnswer In PanelType.Answers
       For Each TempRow In TempTable.Rows
         ModelAttrValue = TempRow("Attr2").ToString
         PanelsWithoutGlass = Split(ModelAttrValue, "::")

         If UBound(PanelsWithoutGlass) > 0 AndAlso Trim(PanelsWithoutGlass(0)) = TempAnswer.BackendName Then
           ' The hinging rule used throughout: with "SDLT" hinging, only rows whose value contains
           ' "::1-" count. With any other hinging, only rows without it count. For example, a row
           ' "Deluxe::1-..." can enable Deluxe only for SDLT.
           If HingingValue = "SDLT" And ModelAttrValue.Contains("::1-") Then
             TempAnswer.Visible = True
           ElseIf HingingValue <> "SDLT" And Not ModelAttrValue.Contains("::1-") Then
             TempAnswer.Visible = True
           End If
         End If
       Next
     Next

     ' The preset replaces the answer only when one is already chosen and the preset names an
     ' existing answer. A first-time question with no current answer keeps no selection.
     If (StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS") AndAlso PanelsWithoutGlassAnswer <> "NA" AndAlso PanelType.CurrentAnswer IsNot Nothing AndAlso PanelType.Answers(PanelsWithoutGlassAnswer) IsNot Nothing Then
       PanelType.CurrentAnswer = PanelType.Answers(PanelsWithoutGlassAnswer)
     End If

     ' Glass-only units and saddle parts never offer Craftsman. They also drop Rustic unless the
     ' hinging is "SDLT".
     If UnitTypeValue = "Glass Only" Or IsComponentPartsSaddle Then
       PanelType.Answers.SetVisible(False, "Craftsman")
       If HingingValue <> "SDLT" Then PanelType.Answers.SetVisible(False, "Rustic")
     End If


     ' Validation runs after visibility and presets are final. PanelTypeValue is read after this,
     ' so the next queries use the validated answer.
     ValidateCurrentQuestion(PanelType)
     '************
     'Panel With Glass
     '************
     Dim PanelTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", False)
     ' An "N/A" panel type hides the question again, but the value "N/A" is still used in the
     ' queries below.
     If PanelTypeValue = "N/A" Then PanelType.Visible = False

     SQLString = "SELECT Attr2, Attr3 FROM Attributes WHERE "
     ' These rows are matched on panel type in Attr2. Field 0 of Attr3 names the glass option,
     ' while the hinging rule still tests Attr2.
     SQLString = SQLString & "Attr2 like '%" & Replace(PanelTypeValue, "'", "''") & "%'"
     SQLString = SQLString & " AND GroupID = 359"

     FillAttributeDataset(SQLString, TempTable)

     PanelWithGlass.Visible = True
     PanelWithGlass.HideAllAnswers()
     For Each TempAnswer In PanelWithGlass.Answers
       For Each TempRow In TempTable.Rows
         DesignModelName = TempRow("Attr3").ToString
         ModelAttrValue = TempRow("Attr2").ToString
         PanelWithGlassOptions = Split(DesignModelName, "::")

         If UBound(PanelWithGlassOptions) > 0 AndAlso Trim(PanelWithGlassOptions(0)) = TempAnswer.BackendName Then
           If HingingValue = "SDLT" And ModelAttrValue.Contains("::1-") Then
             TempAnswer.Visible = True
           ElseIf HingingValue <> "SDLT" And Not ModelAttrValue.Contains("::1-") Then
             TempAnswer.Visible = True
           End If
         End If
       Next
     Next

     If (StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS") AndAlso PanelWithGlassAnswer <> "NA" AndAlso PanelWithGlass.CurrentAnswer IsNot Nothing AndAlso PanelWithGlass.Answers(PanelWithGlassAnswer) IsNot Nothing Then
       PanelWithGlass.CurrentAnswer = PanelWithGlass.Answers(PanelWithGlassAnswer)
     End If

     ' These removals run after the preset step, so they can hide a preset answer. The following
     ' ValidateCurrentQuestion call then sees the reduced set.
     If UnitTypeValue = "Glass Only" Then PanelWithGlass.Answers.SetVisible(False, "No Glass")

     If IsComponentPartsSaddle Then
       PanelWithGlass.Answers.SetVisible(False, "No Glass")
       PanelWithGlass.Answers.SetVisible(False, "Venting Glass")
     End If

     If IsComponentPartsPDLKit Then
       PanelWithGlass.Answers.SetVisible(False, "No Glass")
       PanelWithGlass.Answers.SetVisible(False, "Venting Glass")
       PanelWithGlass.Answers.SetVisible(False, "Decorative")
       PanelWithGlass.Answers.SetVisible(False, "Glass With Blinds")
     End If

     ' For corner sections, the panel type decides a single glass option, replacing every earlier
     ' filter. Other panel types keep the filtered set.
     If IsCornerSection Then
       If PanelTypeValue = "Standard" Or PanelTypeValue = "Deluxe" Or PanelTypeValue = "Rustic" Then
         PanelWithGlass.HideAllAnswers()
         PanelWithGlass.Answers.SetVisible(True, "No Glass")
       ElseIf PanelTypeValue = "Craftsman" Then
         PanelWithGlass.HideAllAnswers()
         PanelWithGlass.Answers.SetVisible(True, "Non-Decorative")
       End If

     End If

     ValidateCurrentQuestion(PanelWithGlass)

     '************
     'Decorative Glass Design
     '************
     SQLString = "SELECT Attr3 FROM Attributes WHERE "
     ' The query fills TempTable now, but the rows are used only when the glass choice is
     ' "Decorative".
     SQLString = SQLString & "Attr1 like '%" & Replace(SashMaterialValue, "'", "''") & "%'"
     SQLString = SQLString & " AND Attr2 like '%" & Replace(PanelTypeValue, "'", "''") & "%'"
     SQLString = SQLString & " AND GroupID = 359"

     FillAttributeDataset(SQLString, TempTable)

     ' The first validation runs before any decorative filtering. This means the glass choice read
     ' next is not affected by stale decorative answers.
     ValidateCurrentQuestion(DecorativeGlassDesign)

     ' This variable first holds the panel-with-glass value. It is replaced by the actual
     ' decorative design only in the "Decorative" branch, so otherwise the grain and style queries
     ' match Attr3 against values such as "Non-Decorative".
     Dim DecorativeGlassDesignValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel with Glass", True)

     If DecorativeGlassDesignValue = "Decorative" Then
       DecorativeGlassDesign.Visible = True
       DecorativeGlassDesign.HideAllAnswers()
       For Each TempAnswer In DecorativeGlassDesign.Answers
         For Each TempRow In TempTable.Rows
           ModelAttr3 = TempRow.Item("Attr3").ToString
           DecorativeGlassOptions = Split(ModelAttr3, "::")
           ' Field 1 must contain "x" and must contain the answer's back-end name as a substring.
           ' As a result, one row can enable several designs listed in that field.
           If UBound(DecorativeGlassOptions) >= 1 AndAlso DecorativeGlassOptions(1).Contains("x") AndAlso Trim(DecorativeGlassOptions(1)).Contains(TempAnswer.BackendName) Then TempAnswer.Visible = True
         Next
       Next
       If DecorativeGlassDesignValue = "Decorative" Then
         DecorativeGlassDesign.Answers.SetVisible(False, "Capella")
         DecorativeGlassDesign.Answers.SetVisible(False, "Catalina")
       End If

       ' Capella and Catalina were just hidden, so a current choice of either is moved to "Custom
       ' Decorative Glass" when that answer exists.
       If DecorativeGlassDesign IsNot Nothing AndAlso DecorativeGlassDesign.CurrentAnswer IsNot Nothing AndAlso (DecorativeGlassDesign.CurrentAnswerBackendName = "Capella" Or DecorativeGlassDesign.CurrentAnswerBackendName = "Catalina") AndAlso DecorativeGlassDesign.Answers("Custom Decorative Glass") IsNot Nothing Then DecorativeGlassDesign.CurrentAnswer = DecorativeGlassDesign.Answers("Custom Decorative Glass")

       If (StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS") AndAlso DecorativeGlassAnswer <> "NA" AndAlso DecorativeGlassDesign.CurrentAnswer IsNot Nothing AndAlso DecorativeGlassDesign.Answers(DecorativeGlassAnswer) IsNot Nothing Then
         DecorativeGlassDesign.CurrentAnswer = DecorativeGlassDesign.Answers(DecorativeGlassAnswer)
       End If

       ValidateCurrentQuestion(DecorativeGlassDesign)

       DecorativeGlassDesignValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Decorative Glass Design", True)
     End If

     '************
     'Panel Grain
     '************
     SQLString = "SELECT Attr1 FROM Attributes WHERE "
     ' Rows must match the sash, the panel type and the decorative value. Field 1 of Attr1 gives
     ' the grain. For example, Attr1 "Fiberglass::Oak" enables the Oak answer.
     SQLString = SQLString & "Attr1 like '%" & Replace(SashMaterialValue, "'", "''") & "%'"
     SQLString = SQLString & " AND Attr2 like '%" & Replace(PanelTypeValue, "'", "''") & "%'"
     SQLString = SQLString & " AND Attr3 like '%" & Replace(DecorativeGlassDesignValue, "'", "''") & "%'"
     SQLString = SQLString & " AND GroupID = 359"

     FillAttributeDataset(SQLString, TempTable)

     PanelGrain.Visible = True
     PanelGrain.HideAllAnswers()
     For Each TempAnswer In PanelGrain.Answers
       For Each TempRow In TempTable.Rows
         ModelAttr3 = TempRow("Attr1").ToString
         PanelGrainOptions = Split(ModelAttr3, "::")
         If UBound(PanelGrainOptions) >= 1 AndAlso Trim(PanelGrainOptions(1)) = TempAnswer.BackendName Then
           TempAnswer.Visible = True

           ' A help image is set only for these six panel-type and grain pairs. Other pairs keep
           ' whatever image they already had.
           If PanelTypeValue = "Standard" And TempAnswer.BackendName = "Oak" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-StandardTextured-sm.jpg"
           ElseIf PanelTypeValue = "Deluxe" And TempAnswer.BackendName = "Oak" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-DeluxeOak-sm.jpg"
           ElseIf PanelTypeValue = "Rustic" And TempAnswer.BackendName = "Mahogany" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-RusticMahogany-sm.jpg"
           ElseIf PanelTypeValue = "Deluxe" And TempAnswer.BackendName = "Mahogany" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-DeluxeMahogany-sm.jpg"
           ElseIf PanelTypeValue = "Craftsman" And TempAnswer.BackendName = "Fir" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-CraftsmanFir-sm.jpg"
           ElseIf PanelTypeValue = "Deluxe" And TempAnswer.BackendName = "Fir" Then
             TempAnswer.HelpImage = "QA\K-Door Styles\Grains-DeluxeFir-sm.jpg"
           End If
         End If
       Next
     Next

     If (StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS") AndAlso PanelGrainAnswer <> "NA" AndAlso PanelGrain.CurrentAnswer IsNot Nothing AndAlso PanelGrain.Answers(PanelGrainAnswer) IsNot Nothing Then
       PanelGrain.CurrentAnswer = PanelGrain.Answers(PanelGrainAnswer)
     End If

     ' Deluxe corner sections are limited to these three grains, whatever the attribute rows
     ' allowed.
     If IsCornerSection AndAlso PanelTypeValue = "Deluxe" Then
       PanelGrain.HideAllAnswers()
       PanelGrain.Answers.SetVisible(True, "Cherry and Mahogany")
       PanelGrain.Answers.SetVisible(True, "Fir")
       PanelGrain.Answers.SetVisible(True, "Oak")
     End If

     ValidateCurrentQuestion(PanelGrain)
     Dim PanelGrainValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True)

     SQLString = "SELECT AttrValue, Attr2 FROM Attributes WHERE "
     ' This is an exact match on Attr1, built as sash::grain. For example, "Fiberglass" and
     ' "Smooth" give "Fiberglass::Smooth". The other columns are substring matches.
     SQLString = SQLString & "Attr1 = '" & Replace(SashMaterialValue, "'", "''") & "::" & Replace(PanelGrainValue, "'", "''") & "'"
     SQLString = SQLString & " AND Attr2 like '%" & Replace(PanelTypeValue, "'", "''") & "%'"
     SQLString = SQLString & " AND Attr3 like '%" & Replace(DecorativeGlassDesignValue, "'", "''") & "%'"
     SQLString = SQLString & " AND GroupID = 359"

     FillAttributeDataset(SQLString, TempTable)

     PanelStyle.Visible = True
     PanelStyle.HideAllAnswers()

     For Each TempAnswer In PanelStyle.Answers
       For Each TempRow In TempTable.Rows
         ModelAttrValue = TempRow("AttrValue").ToString
         DesignModelValue = TempRow("Attr2").ToString
         PanelStyleOptions = Split(ModelAttrValue, "::")

         ' Field 0 of AttrValue is the style's back-end name. A non-blank field 1 is a help image
         ' file under "QA\K-Door Styles\". The hinging rule tests Attr2 here.
         If UBound(PanelStyleOptions) > 0 AndAlso Trim(PanelStyleOptions(0)) = TempAnswer.BackendName Then

           If HingingValue = "SDLT" And DesignModelValue.Contains("::1-") Then
             TempAnswer.Visible = True
             If UBound(PanelStyleOptions) >= 1 Then
               If Trim(PanelStyleOptions(1)) <> "" Then TempAnswer.HelpImage = "QA\K-Door Styles\" & Trim(PanelStyleOptions(1))
             End If
           ElseIf HingingValue <> "SDLT" And Not DesignModelValue.Contains("::1-") Then
             TempAnswer.Visible = True

             If UBound(PanelStyleOptions) >= 1 AndAlso Trim(PanelStyleOptions(1)) <> "" Then
               TempAnswer.HelpImage = "QA\K-Door Styles\" & Trim(PanelStyleOptions(1))

             End If
           End If

         End If
       Next
     Next

     ' Keys "23" and "28" are always collected, and "694" and "422" only without "SDLT" hinging.
     ' They take effect only in the final ValidateInternalAnswers call.
     keystoremove.Add("23")
     keystoremove.Add("28")
     If HingingValue <> "SDLT" Then
       keystoremove.Add("694")
       keystoremove.Add("422")
     End If

     ' "Undecided" and the custom styles are shown regardless of the attribute rows. "Custom
     ' Smooth" is shown only for the Smooth grain, and "Custom WoodGrain" for every other grain.
     If PanelStyle.Answers("Undecided") IsNot Nothing Then PanelStyle.Answers("Undecided").Visible = True

     If PanelGrainValue = "Smooth" Then
       If PanelStyle.Answers("Custom Smooth") IsNot Nothing Then PanelStyle.Answers("Custom Smooth").Visible = True
       ' The dev-server style appears only when the glass choice is "Non-Decorative". This works
       ' because the variable still holds the panel-with-glass value in that case.
       If bIsUserOnDevServer And DecorativeGlassDesignValue = "Non-Decorative" AndAlso PanelStyle.Answers("Custom Panel Style w/ Glass") IsNot Nothing Then PanelStyle.Answers("Custom Panel Style w/ Glass").Visible = True
     End If

     If PanelGrainValue <> "Smooth" AndAlso PanelStyle.Answers("Custom WoodGrain") IsNot Nothing Then PanelStyle.Answers("Custom WoodGrain").Visible = True

     ' Unlike the other preset steps, there is no "NA" check here. A style map with fewer than
     ' five fields leaves "Undecided", so a mapped style is reset to "Undecided" when that answer
     ' exists.
     If (StyleDesign.StartsWith("F") And StyleDesign <> "Full Lite" And StyleDesign <> "Full Panel" Or StyleDesign = "ASL-DS") AndAlso PanelStyle.CurrentAnswer IsNot Nothing AndAlso PanelStyle.Answers(PanelStyleAnswer) IsNot Nothing Then
       PanelStyle.CurrentAnswer = PanelStyle.Answers(PanelStyleAnswer)
     End If

     If IsComponentPartsSaddle Then PanelStyle.Answers.SetVisible(False, "10 (Flush Glazed)")

     ' Corner sections show one style per panel type. A Deluxe corner with a grain other than Oak,
     ' "Cherry and Mahogany" or Fir is left with no visible style.
     If IsCornerSection Then
       PanelStyle.HideAllAnswers()
       If PanelTypeValue = "Standard" Then
         PanelStyle.Answers.SetVisible(True, "60")
       ElseIf PanelTypeValue = "Craftsman" Then
         PanelStyle.Answers.SetVisible(True, "3CB03P")
       ElseIf PanelTypeValue = "Rustic" Then
         PanelStyle.Answers.SetVisible(True, "24")
       ElseIf PanelTypeValue = "Deluxe" Then
         If PanelGrainValue = "Oak" Or PanelGrainValue = "Cherry and Mahogany" Then
           PanelStyle.Answers.SetVisible(True, "60")
         ElseIf PanelGrainValue = "Fir" Then
           PanelStyle.Answers.SetVisible(True, "31")
         End If
       End If
     End If

     ' This runs last among the visibility rules, so a custom decorative glass overrides even the
     ' corner-section choice. Only the custom style matching the grain remains.
     If DecorativeGlassDesignValue = "Custom Decorative Glass" Then
       PanelStyle.HideAllAnswers()
       If PanelGrainValue = "Smooth" Then
         PanelStyle.Answers.SetVisible(True, "Custom Smooth")
       Else
         PanelStyle.Answers.SetVisible(True, "Custom WoodGrain")
       End If
     End If

     'Custom ID 1451
     Dim CallWidth As String = ""
     ' A missing dimension or unanswered size leaves the value empty. None of the size comparisons
     ' below can then match.
     Dim CallHeight As String = ""
     Dim Dimension As WeltaRia.Dimension
     Dimension = SourceWindow.Dimensions("Call Width")
     If Dimension IsNot Nothing AndAlso Dimension.CurrentAnswer IsNot Nothing Then
       CallWidth = Dimension.CurrentAnswer.DisplayName
     End If
     Dimension = SourceWindow.Dimensions("Call Height")
     If Dimension IsNot Nothing AndAlso Dimension.CurrentAnswer IsNot Nothing Then
       CallHeight = Dimension.CurrentAnswer.DisplayName
     End If

     If PanelStyle IsNot Nothing AndAlso PanelStyle.CurrentAnswer IsNot Nothing Then
       ' The first rule sends two cases to "Custom Smooth": style 52 Standard Smooth at 2-10 by
       ' 6-8, and flush glazed Standard Smooth or Oak at widths 2-6, 2-8 or 3-0 by height 8-0. For
       ' example, Oak flush glazed at 3-0 by 8-0 becomes "Custom Smooth", not WoodGrain.
       If (SashMaterial.CurrentAnswerBackendName = "Fiberglass" And ((PanelStyle.CurrentAnswerBackendName = "52" And PanelType.CurrentAnswerBackendName = "Standard" And PanelGrain.CurrentAnswerBackendName = "Smooth" And CallWidth = "2-10" And CallHeight = "6-8") Or (PanelStyle.CurrentAnswerBackendName = "10 (Flush Glazed)" And PanelType.CurrentAnswerBackendName = "Standard" And (PanelGrain.CurrentAnswerBackendName = "Smooth" Or PanelGrain.CurrentAnswerBackendName = "Oak") And (CallWidth = "2-6" Or CallWidth = "2-8" Or CallWidth = "3-0") And CallHeight = "8-0"))) AndAlso PanelStyle.Answers("Custom Smooth") IsNot Nothing Then
         PanelStyle.CurrentAnswer = PanelStyle.Answers("Custom Smooth")
       End If

       ' This is reached for flush glazed styles that were not switched above, so any size and any
       ' panel type. The grain picks the custom style, and grains other than Smooth and Oak are
       ' left unchanged.
       If SashMaterial.CurrentAnswerBackendName = "Fiberglass" And PanelStyle.CurrentAnswerBackendName = "10 (Flush Glazed)" Then
         If PanelGrain.CurrentAnswerBackendName = "Smooth" Then
           If PanelStyle.Answers("Custom Smooth") IsNot Nothing Then PanelStyle.CurrentAnswer = PanelStyle.Answers("Custom Smooth")
         ElseIf PanelGrain.CurrentAnswerBackendName = "Oak" Then
           If PanelStyle.Answers("Custom WoodGrain") IsNot Nothing Then PanelStyle.CurrentAnswer = PanelStyle.Answers("Custom WoodGrain")
         End If
       End If

       ' With And binding tighter than Or, the listed styles apply at any size on Standard panels.
       ' Styles 38, 422* and 607-RLB apply only at their listed widths with height 6-8. For
       ' example, style 38 qualifies at 1-2 by 6-8 but not at 2-8 by 6-8.
       If SashMaterial.CurrentAnswerBackendName = "Fiberglass" AndAlso (PanelType.CurrentAnswerBackendName = "Standard" And (PanelStyle.CurrentAnswerBackendName = "28" Or PanelStyle.CurrentAnswerBackendName = "66" Or PanelStyle.CurrentAnswerBackendName = "684-CM9" Or PanelStyle.CurrentAnswerBackendName = "686-CM15" Or PanelStyle.CurrentAnswerBackendName = "686-CM10" Or PanelStyle.CurrentAnswerBackendName = "690-RLB" Or PanelStyle.CurrentAnswerBackendName = "692-RLB" Or PanelStyle.CurrentAnswerBackendName.StartsWith("814") Or PanelStyle.CurrentAnswerBackendName.StartsWith("819") Or PanelStyle.CurrentAnswerBackendName.StartsWith("OG36") Or PanelStyle.CurrentAnswerBackendName = "OG93" Or PanelStyle.CurrentAnswerBackendName = "38" And ((CallWidth = "1-0" Or CallWidth = "1-2") And CallHeight = "6-8") Or PanelStyle.CurrentAnswerBackendName.StartsWith("422") And ((CallWidth = "1-0" Or CallWidth = "1-2" Or CallWidth = "2-8" Or CallWidth = "3-0") And CallHeight = "6-8") Or PanelStyle.CurrentAnswerBackendName = "607-RLB" And ((CallWidth = "2-8" Or CallWidth = "3-0") And CallHeight = "6-8"))) Then
         If PanelGrain.CurrentAnswerBackendName = "Smooth" Then
           If PanelStyle.Answers("Custom Smooth") IsNot Nothing Then PanelStyle.CurrentAnswer = PanelStyle.Answers("Custom Smooth")
         ElseIf PanelGrain.CurrentAnswerBackendName = "Oak" Then
           If PanelStyle.Answers("Custom WoodGrain") IsNot Nothing Then PanelStyle.CurrentAnswer = PanelStyle.Answers("Custom WoodGrain")
         End If
       End If
     End If

     'hide the old keys per CR 2659
     Call ValidateInternalAnswers(SourceWindow, PanelStyle, keystoremove)
     ' The final validation runs after the forced custom answers and the key-based pass, so it
     ' checks the style that will actually stand.
     ValidateCurrentQuestion(PanelStyle, SourceWindow)

   End If

 End Sub

#End Region
End Class
