' For a window that passes the stand-alone component parts screen check, this recomputes which
' answers of about twenty screen component questions are visible, working down a fixed cascade.
' The cascade runs from series, through product, model, spring screen and plunger/pin location, to
' the custom plunger and pin sub-questions, cross bar, handle, panels wide and screen operation.
' After each earlier stage is filtered and validated, its chosen value is read back by section and
' question name with GetQuestionCurrentBackEndValue, and that string steers the next stage, so the
' stages must run in this order. Series and product availability come from Attributes rows fetched
' through FillAttributeDataset. Client groupings and the user's security XML gate the restricted
' series, and every question is validated again at the end.
Imports WeltaRia
Imports WeltaRia.Paradigm
Imports WeltaRia.QAModule
Imports WeltaRia.Constants
Imports TormeVex
Imports ZALDETIA.Common

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Filter Routines"


    ''' <summary>
    ''' All twenty question arguments are required, and the routine exits without touching anything
    ''' if any one is missing. Questions are changed in place: answers are hidden with
    ''' HideAllAnswers or SetVisible(False, ...) and then selectively revealed. A question's own
    ''' Visible flag is only ever set to True here, never back to False. SourceWindow supplies the
    ''' shape and is the source every chosen value is read back from.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsScreen(ByVal SourceWindow As AWindow, ByRef Series As Question, ByRef SubCategory As Question, ByRef IncludeWoodParts As Question, ByRef Model As Question, ByRef UnitHinging As Question, ByRef SpringScreen As Question, ByRef PlungerPinLocation As Question, ByRef HandleLocation As Question, ByRef CrossBarLocation As Question, ByRef TopLeftPlungerLocation As Question, ByRef BottomLeftPlungerLocation As Question, ByRef TopRightPlungerLocation As Question, ByRef BottomRightPlungerLocation As Question, ByRef ScreenPinLocationLeft As Question, ByRef ScreenPinLocationRight As Question, ByRef SpecialHandleLocation As Question, ByRef Screen711 As Question, ByRef SpecialCrossBarLocation As Question, ByRef NumberOfPanelsWide As Question, ByRef ScreenOperation As Question)
        ' Because each missing question returns early, every later IsNot Nothing test on these
        ' parameters always passes.
        If Series Is Nothing Then Return
        If SubCategory Is Nothing Then Return
        If IncludeWoodParts Is Nothing Then Return
        If Model Is Nothing Then Return
        If UnitHinging Is Nothing Then Return
        If SpringScreen Is Nothing Then Return
        If PlungerPinLocation Is Nothing Then Return
        If HandleLocation Is Nothing Then Return
        If CrossBarLocation Is Nothing Then Return
        If TopLeftPlungerLocation Is Nothing Then Return
        If BottomLeftPlungerLocation Is Nothing Then Return
        If TopRightPlungerLocation Is Nothing Then Return
        If BottomRightPlungerLocation Is Nothing Then Return
        If ScreenPinLocationLeft Is Nothing Then Return
        If ScreenPinLocationRight Is Nothing Then Return
        If SpecialHandleLocation Is Nothing Then Return
        If Screen711 Is Nothing Then Return
        If SpecialCrossBarLocation Is Nothing Then Return
        If NumberOfPanelsWide Is Nothing Then Return
        If ScreenOperation Is Nothing Then Return

        ' Windows not recognised as a stand-alone component parts screen are left completely
        ' unchanged.
        If CC_IsStandAloneComponentPartsScreen(SourceWindow) = False Then Return


        ' Each client flag below starts False and can only be switched on. Each flag gates one
        ' restricted series token in the series stage.
        Dim ForgentClient As Boolean = False
        Dim VnlOnly As Boolean = False
        Dim VivanteClient As Boolean = False
        Dim TOnly As Boolean = False
        Dim IsArchedShape As Boolean = False
        ' FilterTemp decides whether the Model question is rebuilt. It is set either by a direct
        ' series/product test or by any model token differing from "None".
        Dim FilterTemp As Boolean = False
        Dim IsCustomPPLTL As Boolean = False
        Dim IsCustomPPLBL As Boolean = False
        Dim IsCustomPPL711 As Boolean = False
        Dim IsCustomPPLPIN As Boolean = False
        Dim GoToToAddRetractableWood As Boolean
        Dim CheckCriteria As Boolean
        Dim PPLFalse As Boolean = False
        Dim bOpSlideP As Boolean = False
        ' ShowScreenOperation and ScreenOperationType are filled in by the handle and product
        ' checks near the end. They are only acted on in the final screen-operation stage.
        Dim ShowScreenOperation As Boolean = False

        ' ComponentProduct and ComponentModel are reused. During the series loop ComponentProduct
        ' holds each series answer, and later it holds the chosen product. ComponentModel holds
        ' each product answer during the subcategory loop, and later the chosen model.
        Dim ConcatancatedSeries, PPLFiltered, ComponentModel As String
        Dim ComponentProduct, CrossBarFiltered, HandleFiltered, ModelOptionXMLName As String
        Dim ModelReturn, ModelCompFilter, MyReturnModel As Object
        ' These strings are tokens naming which Model answers to reveal. "None" means off, and the
        ' model stage compares them against fixed token values.
        Dim TWDHTrd, GADHStr, GADHXLStr, GADHMaj, GADHMag, OWCDHTrd, GADHVTrd, GACrank, VPDHTrd, Three916, Screen711Filter As String
        ' "None" matches no branch of the final screen-operation stage. If nothing assigns a type,
        ' the question can be shown with every answer hidden.
        Dim ScreenOperationType As String = "None"


        ' Any grouping whose IntegrationID equals the given ID switches the flag on. A null
        ' clientInfo or Groupings leaves it False. IDs are compared exactly and case-sensitively.
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each group As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If group.IntegrationID = "FORGENT" Then ForgentClient = True
                Next
            End If
        End If
        ' The user's security XML can grant the same flag independently of the client groupings.
        ' This is a plain substring test on the XML text, not an XML parse.
        If LibraryObject IsNot Nothing Then
            If LibraryObject.UserObject IsNot Nothing Then
                If LibraryObject.UserObject.SecurityXML IsNot Nothing Then
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then ForgentClient = True
                End If
            End If
        End If

        ' Either of two grouping IDs enables this flag.
        VnlOnly = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each group As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If group.IntegrationID = "VLONLY" Or group.IntegrationID = "VISTA" Then VnlOnly = True
                Next
            End If
        End If

        ' A single grouping ID enables this flag.
        VivanteClient = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each group As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If group.IntegrationID = "VIVANTE" Then VivanteClient = True
                Next
            End If
        End If

        ' Either of two grouping IDs enables this flag. One of them looks numeric but is still
        ' compared as text.
        TOnly = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each group As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If group.IntegrationID = "TTONLY" Or group.IntegrationID = "4500" Then TOnly = True
                Next
            End If
        End If


        ModelReturn = "*ALL"
        ModelCompFilter = "-"
        MyReturnModel = "-"
        ModelOptionXMLName = ""

        ' An arched shape is any of the eight arched casement or arched sliding-door shapes
        ' listed. Later this flag only decides whether the French casement push-out product gets a
        ' screen operation.
        IsArchedShape = False
        If SourceWindow.Shape = WindowTypes.ArchDblFrenchCsmtHalfCirEgg Or
           SourceWindow.Shape = WindowTypes.ArchDblFrenchCsmtHalfCirSemiCirc Or
           SourceWindow.Shape = WindowTypes.ArchPairFrenCsmtHalfCirEgg Or
           SourceWindow.Shape = WindowTypes.ArchPairFrenCsmtHalfCirSemiCirc Or
           SourceWindow.Shape = WindowTypes.ArchCsmtHalfCirEgg Or
           SourceWindow.Shape = WindowTypes.ArchCsmtHalfCirSemiCirc Or
           SourceWindow.Shape = WindowTypes.ArchSGDHalfCirEgg Or
           SourceWindow.Shape = WindowTypes.ArchSGDHalfCirSemiCirc Then IsArchedShape = True

        ComponentProduct = "N/A"

        'Filters the product options based on their dependencies
        If Series IsNot Nothing Then

            ' All series answers are hidden first, then each is revealed only if the attribute
            ' lookup finds a usable row. CheckCriteria records whether at least one answer
            ' qualified, so that the question itself is shown only in that case.
            Series.HideAllAnswers()
            CheckCriteria = False

            For Each Ans As Answer In Series.Answers
                ' The answer's backend name serves both as the token for the client-flag checks
                ' and as the search text for the attribute query.
                ComponentProduct = Ans.BackendName

                ' A series answer whose name contains a restricted token becomes "N/A" unless the
                ' matching client flag is on. For example, with no groupings and no security
                ' entry, any such answer skips the lookup and stays hidden.
                If ComponentProduct.Contains("Forgent") And Not ForgentClient Then ComponentProduct = "N/A"
                If ComponentProduct.Contains("Teutonic") And Not TOnly Then ComponentProduct = "N/A"
                If ComponentProduct.Contains("VistaLuxe") And Not VnlOnly Then ComponentProduct = "N/A"
                If ComponentProduct.Contains("Vivante") And Not VivanteClient Then ComponentProduct = "N/A"

                ModelCompFilter = "-"
                MyReturnModel = "-"
                ModelOptionXMLName = ""

                Dim ModelOptionData As System.Data.DataTable = Nothing
                Dim ModelOptionRow As System.Data.DataRow = Nothing
                Dim ProductSQl As String = ""
                Dim ModelOptionValue As String

                ''Fill dataset with appropriate component information if left and right hand screen is not choosen
                If ComponentProduct <> "N/A" And ComponentProduct <> "*ALL" And ComponentProduct <> "*All" Then

                    ProductSQl = "SELECT AttrValue, Attr1 FROM Attributes WHERE "

                    ' Single quotes are doubled so that a name containing an apostrophe stays
                    ' inside the SQL literal. The surrounding % wildcards make this a substring
                    ' match on Attr1. For example, "Classic Series" gives Attr1 like '%Classic
                    ' Series%'.
                    ProductSQl = ProductSQl & "Attr1 like  '%" & ComponentProduct.Replace("'", "''") & "%'"

                    ' The lookup is limited to one fixed attribute group, and the product stage
                    ' below uses the same group.
                    ProductSQl = ProductSQl & " AND GroupID = 346"
                    ModelOptionData = Nothing
                    ModelOptionRow = Nothing

                    ' FillAttributeDataset fills ModelOptionData through its reference argument.
                    ' The loop that follows reads its Rows directly, so a table is expected back.
                    FillAttributeDataset(ProductSQl, ModelOptionData)
                    For Each ModelOptionRow In ModelOptionData.Rows

                        ModelOptionValue = ModelOptionRow.Item("AttrValue").ToString
                        ' One row with an AttrValue that is non-empty and not exactly "False" is
                        ' enough to reveal the answer. A database null converts to "" and does not
                        ' count. Because the comparison is case-sensitive, "false" in lower case
                        ' would count.
                        If ModelOptionValue <> "" And ModelOptionValue <> "False" Then
                            CheckCriteria = True
                            Ans.Visible = True
                        End If
                    Next
                End If


            Next
            ' The question is shown only if at least one answer survived. Otherwise its visibility
            ' is left as it was.
            If CheckCriteria = True Then Series.Visible = True
        End If

        ' Series is validated before its chosen value is read back on the next line. Every later
        ' stage keys off that value.
        ValidateCurrentQuestion(Series, Nothing)


        ' The chosen series is read from the window by section and question name. Later stages
        ' mostly test this string with Contains, but a few compare it to exact series names.
        ConcatancatedSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

        'Filters the product options based on their dependencies
        ModelCompFilter = "-"
        MyReturnModel = "-"
        ModelOptionXMLName = ""
        ComponentModel = "N/A"
        PPLFalse = False

        ' Each product answer is first checked against the window shape and then against the
        ' attribute table for the chosen series. Both checks must pass for the answer to be shown.
        If SubCategory IsNot Nothing Then
            SubCategory.HideAllAnswers()
            CheckCriteria = False

            For Each Ans As Answer In SubCategory.Answers
                ComponentModel = Ans.BackendName

                ' Most product families are allowed only on the plain Window shape. For example,
                ' an answer containing "Awning" on any other shape becomes "N/A" and skips the
                ' lookup.
                If ComponentModel.Contains("Sliding Window") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If


                If ComponentModel.Contains("Pocket Window") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                If ComponentModel.Contains("Tilt Turn") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If


                ' The shape checks run one after another on the same name, so a name matching
                ' several patterns must pass each applicable rule. Once a name has become "N/A",
                ' no later pattern matches it.
                If ComponentModel.Contains("Awning") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                ' Casement crank-out products are excluded only on the XOLeft and XORight shapes.
                ' Every other shape keeps them. The name "French Casement Crank Out" also contains
                ' this pattern, so it is dropped on those two shapes before the French rule below
                ' is reached.
                If ComponentModel.Contains("Casement Crank Out") Then
                    If SourceWindow.Shape = WindowTypes.XOLeft Or SourceWindow.Shape = WindowTypes.XORight Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                ' Full hung screens are allowed on the plain Window shape and on all eight arched
                ' shapes. Half hung screens, below, are allowed only on Window.
                If ComponentModel.Contains("Double Hung Full Screen") Or
                   ComponentModel.Contains("Single Hung Full Screen") Then
                    If SourceWindow.Shape <> WindowTypes.Window And
                       SourceWindow.Shape <> WindowTypes.ArchDblFrenchCsmtHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchDblFrenchCsmtHalfCirSemiCirc And
                       SourceWindow.Shape <> WindowTypes.ArchPairFrenCsmtHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchPairFrenCsmtHalfCirSemiCirc And
                       SourceWindow.Shape <> WindowTypes.ArchCsmtHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchCsmtHalfCirSemiCirc And
                       SourceWindow.Shape <> WindowTypes.ArchSGDHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchSGDHalfCirSemiCirc Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                If ComponentModel.Contains("Double Hung Half Screen") Or
                   ComponentModel.Contains("Single Hung Half Screen") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                ' Door screen products are allowed only on the plain Window shape.
                If ComponentModel.Contains("Exterior Door Sliding Screen") Or
               ComponentModel.Contains("Exterior Door Swinging Screen") Or
               ComponentModel.Contains("Sliding Door Sliding Screen") Then
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                If ComponentModel.Contains("Retractable") Then      ''New For v5.0882
                    If SourceWindow.Shape <> WindowTypes.Window Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                ' Inswing casement and French crank-out products are allowed on Window and on the
                ' four arched double-French and arched casement shapes.
                If ComponentModel.Contains("Inswing Casement Screen") Or
                   ComponentModel.Contains("French Casement Crank Out") Or
                   ComponentModel.Contains("Inswing French Casement Screen") Then
                    If SourceWindow.Shape <> WindowTypes.Window And
                       SourceWindow.Shape <> WindowTypes.ArchDblFrenchCsmtHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchDblFrenchCsmtHalfCirSemiCirc And
                       SourceWindow.Shape <> WindowTypes.ArchCsmtHalfCirEgg And
                       SourceWindow.Shape <> WindowTypes.ArchCsmtHalfCirSemiCirc Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If

                ' The French push-out swinging screen is allowed on Window and on the four arched
                ' pair-French and arched sliding-door shapes. This set is complementary to the one
                ' in the previous rule.
                If ComponentModel.Contains("French Casement Push Out Swinging Screen") Then
                    If SourceWindow.Shape <> WindowTypes.Window And
                      SourceWindow.Shape <> WindowTypes.ArchPairFrenCsmtHalfCirEgg And
                      SourceWindow.Shape <> WindowTypes.ArchPairFrenCsmtHalfCirSemiCirc And
                      SourceWindow.Shape <> WindowTypes.ArchSGDHalfCirEgg And
                      SourceWindow.Shape <> WindowTypes.ArchSGDHalfCirSemiCirc Then
                        ComponentModel = "N/A"
                        PPLFalse = True
                    End If
                End If


                ModelCompFilter = "-"
                MyReturnModel = "-"
                ModelOptionXMLName = ""

                Dim ModelOptionData As System.Data.DataTable = Nothing
                Dim ModelOptionRow As System.Data.DataRow = Nothing
                Dim ProductSQl As String = ""
                Dim ModelOptionValue As String

                ''Fill dataset with appropriate component information if left and right hand screen is not choosen
                If ComponentModel <> "N/A" And ComponentModel <> "*ALL" And ComponentModel <> "All" Then
                    ProductSQl = "SELECT AttrValue, Attr1 FROM Attributes WHERE "


                    ' Attr1 must contain the chosen series followed by "::", and Attr2 must equal
                    ' the product name exactly. For example, "Ultra Series" with "Double Hung Full
                    ' Screen" gives Attr1 like '%Ultra Series::%' AND Attr2 = 'Double Hung Full
                    ' Screen'. If the series read back is empty, the pattern becomes '%::%' and
                    ' matches rows for any series.
                    ProductSQl = ProductSQl & "Attr1 like  '%" & ConcatancatedSeries.Replace("'", "''") & "::%'"

                    ProductSQl = ProductSQl & " AND Attr2 = '" & ComponentModel.Replace("'", "''") & "'"

                    ProductSQl = ProductSQl & " AND GroupID = 346"
                    ModelOptionData = Nothing
                    ModelOptionRow = Nothing

                    FillAttributeDataset(ProductSQl, ModelOptionData)
                    For Each ModelOptionRow In ModelOptionData.Rows

                        ' The same usable-value rule applies as in the series stage: the value
                        ' must be non-empty and not exactly "False".
                        ModelOptionValue = ModelOptionRow.Item("AttrValue").ToString
                        If ModelOptionValue <> "" And ModelOptionValue <> "False" Then
                            CheckCriteria = True
                            Ans.Visible = True
                        End If
                    Next
                End If

            Next
            ' The subcategory question is shown only if some product answer survived the shape and
            ' attribute checks.
            If CheckCriteria = True Then SubCategory.Visible = True
        End If

        ' SubCategory is validated before the chosen product is read back, and that product name
        ' drives everything from here on.
        ValidateCurrentQuestion(SubCategory, Nothing)

        ' From here on, ComponentProduct holds the chosen product name, not a series answer.
        ComponentProduct = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")

        GoToToAddRetractableWood = False

        ' Wood parts apply to retractable products that are not doors, except single, triple and
        ' quad sliding windows and tilt-turn products. For example, "Double Sliding Window
        ' Retractable Screen" qualifies, while "Triple Sliding Window Retractable Screen" does
        ' not.
        If ComponentProduct.Contains("Retractable") Then
            If Not ComponentProduct.Contains("Door") Then GoToToAddRetractableWood = True
            If ComponentProduct.Contains("Single Sliding Window") Or ComponentProduct.Contains("Triple Sliding Window") Or ComponentProduct.Contains("Quad Sliding Window") Or ComponentProduct.Contains("Tilt Turn") Then GoToToAddRetractableWood = False
        End If

        ' IncludeWoodParts is only ever revealed here, never hidden.
        If GoToToAddRetractableWood Then If IncludeWoodParts IsNot Nothing Then IncludeWoodParts.Visible = True


        ' All model tokens are reset to "None" so that only the series/product rules below can
        ' turn Model answers on.
        TWDHTrd = "None"
        GADHStr = "None"
        GADHXLStr = "None"
        GADHMaj = "None"
        GADHMag = "None"
        OWCDHTrd = "None"
        GACrank = "None"
        GADHVTrd = "None"
        VPDHTrd = "None"
        Three916 = "None"
        Screen711Filter = "None"
        FilterTemp = False

        'Filters the product options based on their dependencies


        If ConcatancatedSeries.Contains("Forgent") And (ComponentProduct.Contains("Casement") Or
                                                        ComponentProduct.Contains("Awning") Or
                                                        ComponentProduct.Contains("Double Hung") Or
                                                        ComponentProduct.Contains("Sliding Window") Or
                                                        ComponentProduct.Contains("Sliding Door")) Then
            ' For the first restricted series, window and sliding-door products enable the model
            ' stage even though no token is set. In that case only the generic answers in the
            ' model stage become visible.
            FilterTemp = True
        End If

        ' The series branches are tested in order, Classic, then Heritage, then Ultra, and only
        ' the first match applies. Classic matches products with Contains, while Heritage and
        ' Ultra compare most product names exactly.
        If ConcatancatedSeries.Contains("Classic") Then

            If ComponentProduct.Contains("Double Hung") Or
                       ComponentProduct.Contains("Single Hung") Then
                TWDHTrd = "DHTrd"
                FilterTemp = True
            End If
            ' A Classic sliding-door screen sets two tokens, which reveal the door model answers
            ' in the model stage.
            If ComponentProduct.Contains("Sliding Door Sliding Screen") Then
                TWDHTrd = "VP"
                GADHStr = "GA"
                FilterTemp = True
            End If

        ElseIf ConcatancatedSeries.Contains("Heritage") Then

            ' Heritage full and half hung screens get the same six tokens, including the OWC
            ' token. Retractable hung screens get only the two DHStr/DHXLStr tokens.
            If ComponentProduct = "Double Hung Full Screen" Or ComponentProduct = "Single Hung Full Screen" Then
                TWDHTrd = "DHTrd"
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
                GADHMaj = "DHMaj"
                GADHMag = "DHMag"
                OWCDHTrd = "OWC"
            ElseIf ComponentProduct = "Double Hung Half Screen" Or ComponentProduct = "Single Hung Half Screen" Then
                TWDHTrd = "DHTrd"
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
                GADHMaj = "DHMaj"
                GADHMag = "DHMag"
                OWCDHTrd = "OWC"
            ElseIf ComponentProduct = "Double Hung Retractable Screen" Or ComponentProduct = "Single Hung Retractable Screen" Then
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
            End If
            ' The sliding-door rule sets GADHXLStr to "GA44". No answer check in the model stage
            ' matches that value, so it only helps switch the model stage on.
            If ComponentProduct.Contains("Sliding Door Sliding Screen") Then
                TWDHTrd = "VP"
                GADHStr = "GA"
                GADHXLStr = "GA44"
                FilterTemp = True
            End If

        ElseIf ConcatancatedSeries.Contains("Ultra") Then

            ' Ultra hung screens get the same tokens as Heritage except OWC. Ultra sliding windows
            ' use the Three916 token and, for double and triple full screens, a sliding
            ' Traditional token.
            If ComponentProduct = "Double Hung Full Screen" Or ComponentProduct = "Single Hung Full Screen" Then
                TWDHTrd = "DHTrd"
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
                GADHMaj = "DHMaj"
                GADHMag = "DHMag"
            ElseIf ComponentProduct = "Double Hung Half Screen" Or ComponentProduct = "Single Hung Half Screen" Then
                TWDHTrd = "DHTrd"
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
                GADHMaj = "DHMaj"
                GADHMag = "DHMag"
            ElseIf ComponentProduct = "Double Hung Retractable Screen" Or ComponentProduct = "Single Hung Retractable Screen" Then
                GADHStr = "DHStr"
                GADHXLStr = "DHXLStr"
            ElseIf ComponentProduct = "Single Sliding Window Full Screen" Or ComponentProduct = "Single Sliding Window Half Screen" Then
                Three916 = "SSL916"
            ElseIf ComponentProduct = "Double Sliding Window Full Screen" Then
                ' DSLTrd and TSLTrd are mapped to the same Traditional answer that DHTrd reveals.
                TWDHTrd = "DSLTrd"
                Three916 = "DSL916"
            ElseIf ComponentProduct = "Triple Sliding Window Full Screen" Then
                TWDHTrd = "TSLTrd"
                Three916 = "TSL916"
            ElseIf ComponentProduct = "Quad Sliding Window Full Screen" Then
                ' Quad sliding windows reuse the triple token "TSL916". All three 916 tokens
                ' reveal the same single answer, so this choice does not change the result.
                Three916 = "TSL916"
            ElseIf ComponentProduct = "Triple Sliding Window Half Screen" Or ComponentProduct = "Quad Sliding Window Half Screen" Then
                Three916 = "TSL916"
            ElseIf ComponentProduct = "Triple Sliding Window Retractable Screen" Or ComponentProduct = "Quad Sliding Window Retractable Screen" Then
                Three916 = "TSL916"
            ElseIf ComponentProduct.Contains("Sliding Door Sliding Screen") Then
                ' An Ultra sliding door reveals only the GA answer. Unlike Classic and Heritage,
                ' it sets no Viewport token.
                GADHStr = "GA"
            End If

        End If

        ' Any token other than "None" turns the model stage on. If nothing sets FilterTemp, Model
        ' keeps whatever answers it already had visible.
        If TWDHTrd <> "None" Or
           GADHStr <> "None" Or
           GADHXLStr <> "None" Or
           GADHMaj <> "None" Or
           GADHMag <> "None" Or
           OWCDHTrd <> "None" Or
           Three916 <> "None" Or
           GACrank <> "None" Or
           GADHVTrd <> "None" Or
           Screen711Filter <> "None" Then
            FilterTemp = True
        End If

        If FilterTemp Then
            If Model IsNot Nothing Then
                ' Model answers are rebuilt from scratch only when the stage runs.
                Model.HideAllAnswers()

                ' Series other than Classic, Heritage and Ultra get generic answers. Casement,
                ' awning, hung and sliding-window products get the two window model answers, and
                ' sliding or exterior doors get the two complementary answers.
                If Not (ConcatancatedSeries.Contains("Classic") Or ConcatancatedSeries.Contains("Heritage") Or ConcatancatedSeries.Contains("Ultra")) Then
                    If ComponentProduct.Contains("Casement") Or
                       ComponentProduct.Contains("Awning") Or
                       ComponentProduct.Contains("Double Hung") Or
                       ComponentProduct.Contains("Sliding Window") Then
                        If Model.Answers("Glastra/Wood") IsNot Nothing Then Model.Answers("Glastra/Wood").Visible = True
                        If Model.Answers("Glastra") IsNot Nothing Then Model.Answers("Glastra").Visible = True
                        ' When the translation check passes for this window, a current answer
                        ' whose backend name carries the "Replacement - " prefix is moved to the
                        ' matching unprefixed answer. AnsweredBy is also reset to 0. The move
                        ' happens only if the target answer exists.
                        If QATranslate_IsTranslateAllowed(SourceWindow, 28) Then
                            If Model IsNot Nothing Then
                                If Model.CurrentAnswer IsNot Nothing Then
                                    Select Case Model.CurrentAnswer.BackendName
                                        Case "Replacement - Glastra/Wood"
                                            If Model.Answers("Glastra/Wood") IsNot Nothing Then
                                                Model.CurrentAnswer = Model.Answers("Glastra/Wood")
                                                Model.AnsweredBy = 0
                                            End If
                                        Case "Replacement - Glastra"
                                            If Model.Answers("Glastra") IsNot Nothing Then
                                                Model.CurrentAnswer = Model.Answers("Glastra")
                                                Model.AnsweredBy = 0
                                            End If
                                    End Select
                                End If
                            End If
                        End If
                    End If

                    If ComponentProduct.Contains("Sliding Door") Or
                       ComponentProduct.Contains("Exterior Door") Then
                        If Model.Answers("Complementary Forgent - Wood") IsNot Nothing Then Model.Answers("Complementary Forgent - Wood").Visible = True
                        If Model.Answers("Complementary Forgent - Glastra") IsNot Nothing Then Model.Answers("Complementary Forgent - Glastra").Visible = True
                    End If
                End If


                ' Each token reveals one Model answer by name, and missing answers are skipped by
                ' the IsNot Nothing guard. For example, Heritage with "Double Hung Full Screen"
                ' sets six tokens and reveals six answers.
                If TWDHTrd = "DHTrd" Then If Model.Answers("Traditional") IsNot Nothing Then Model.Answers("Traditional").Visible = True
                If GADHStr = "DHStr" Then If Model.Answers("Sterling") IsNot Nothing Then Model.Answers("Sterling").Visible = True
                If GADHXLStr = "DHXLStr" Then If Model.Answers("XL Sterling") IsNot Nothing Then Model.Answers("XL Sterling").Visible = True
                If GADHMaj = "DHMaj" Then If Model.Answers("Majesta") IsNot Nothing Then Model.Answers("Majesta").Visible = True
                If GADHMag = "DHMag" Then If Model.Answers("Magnum") IsNot Nothing Then Model.Answers("Magnum").Visible = True
                If OWCDHTrd = "OWC" Then If Model.Answers("Old World Classic") IsNot Nothing Then Model.Answers("Old World Classic").Visible = True
                If TWDHTrd = "VP" Then If Model.Answers("Viewport") IsNot Nothing Then Model.Answers("Viewport").Visible = True
                If GADHStr = "GA" Then If Model.Answers("Garden-Aire") IsNot Nothing Then Model.Answers("Garden-Aire").Visible = True
                ' The pre-107 Garden-Aire answer is offered only when the series name is exactly
                ' "Classic Series", not merely when it contains "Classic".
                If GADHStr = "GA" And (ConcatancatedSeries = "Classic Series") Then If Model.Answers("Garden-Aire (Pre-107)") IsNot Nothing Then Model.Answers("Garden-Aire (Pre-107)").Visible = True
                If TWDHTrd = "SSLTrd" Or
                   TWDHTrd = "DSLTrd" Or
                   TWDHTrd = "TSLTrd" Then If Model.Answers("Traditional") IsNot Nothing Then Model.Answers("Traditional").Visible = True
                If Three916 = "SSL916" Or
                   Three916 = "DSL916" Or
                   Three916 = "TSL916" Then If Model.Answers("#916") IsNot Nothing Then Model.Answers("#916").Visible = True

                ' Model is shown whenever this stage runs, even if no answer was revealed.
                Model.Visible = True
            End If
        End If

        '04-17-07 The following code was brought from Truth Table as it was missing to populate
        'values in Component Parts > Unit Hinging Question which is shown for Tilt Turn, 
        'Single Sliding Window Full Screen & Single Sliding Window Half Screen and is visible only for Ultra Series Product. 
        Dim ShowUnitHinging = False

        ' Unit hinging is offered for any tilt-turn product in any series. Single sliding window
        ' full or half screens get it only when the series is exactly "Ultra Series". The
        ' parentheses keep the series test bound to the sliding-window pair only.
        If ComponentProduct.Contains("Tilt Turn") _
            Or (
                (ComponentProduct.Contains("Single Sliding Window Full Screen") Or ComponentProduct.Contains("Single Sliding Window Half Screen")) _
                And (ConcatancatedSeries = "Ultra Series") _
                ) Then
            ShowUnitHinging = True
        End If

        If UnitHinging IsNot Nothing Then
            If ShowUnitHinging Then
                UnitHinging.HideAllAnswers()
                ' Tilt-turn products get three hinging answers. Single sliding windows get the two
                ' active/fixed orders, and any other product leaves every answer hidden.
                If ComponentProduct.Contains("Tilt Turn") Then
                    If UnitHinging.Answers("Turn / Tilt") IsNot Nothing Then UnitHinging.Answers("Turn / Tilt").Visible = True
                    If UnitHinging.Answers("Tilt Only / Hopper") IsNot Nothing Then UnitHinging.Answers("Tilt Only / Hopper").Visible = True
                    If UnitHinging.Answers("Turn Only") IsNot Nothing Then UnitHinging.Answers("Turn Only").Visible = True
                ElseIf ComponentProduct.Contains("Single Sliding Window") Then
                    If UnitHinging.Answers("Active - Fixed") IsNot Nothing Then UnitHinging.Answers("Active - Fixed").Visible = True
                    If UnitHinging.Answers("Fixed - Active") IsNot Nothing Then UnitHinging.Answers("Fixed - Active").Visible = True
                End If
                UnitHinging.Visible = True
            End If
        End If


        ' Model is validated before the chosen model is read back. From here on, ComponentModel
        ' holds that model name.
        ValidateCurrentQuestion(Model, Nothing)
        ComponentModel = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True, "")

        Dim GoToToAddSpringScreen As Boolean = False
        Dim GoToToAddPlungerPinLocaton As Boolean = False

        ' A spring screen is offered only for crank-out products.
        If ComponentProduct.Contains("Crank Out") Then GoToToAddSpringScreen = True
        If SpringScreen IsNot Nothing Then
            If GoToToAddSpringScreen Then
                SpringScreen.Visible = True

                ' For the VistaLuxe series or the combined wood model, the "No" answer is hidden
                ' so that only "Yes" remains. For the other generic model, "Yes" is hidden
                ' instead. Any other model keeps both answers.
                If ConcatancatedSeries.Contains("VistaLuxe") Or
                   ComponentModel = "Glastra/Wood" Then
                    SpringScreen.Answers.SetVisible(False, "No")
                ElseIf ComponentModel = "Glastra" Then
                    SpringScreen.Answers.SetVisible(False, "Yes")
                End If
            End If
        End If
        ' SpringScreen is validated here rather than in the final batch, because its value is read
        ' back on the next step.
        ValidateCurrentQuestion(SpringScreen, Nothing)


        ' PPLFiltered first holds the spring screen choice. A "Yes" there later vetoes the
        ' plunger/pin question.
        PPLFiltered = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Spring Screen", True, "")
        ' This is the base rule for showing the plunger/pin location question. It covers crank-out
        ' or tilt-turn screens that are neither swinging nor retractable, any full or half screen,
        ' and both inswing casement screens. For example, "Double Hung Full Screen" qualifies
        ' through "Full Screen".
        If ((ComponentProduct.Contains("Crank Out") Or
            ComponentProduct.Contains("Tilt Turn Screen")) And
            ComponentProduct.Contains("Swinging") = False And
            ComponentProduct.Contains("Retractable") = False) _
            Or ComponentProduct.Contains("Full Screen") _
            Or ComponentProduct.Contains("Half Screen") _
            Or ComponentProduct.Contains("Inswing Casement Screen") _
            Or ComponentProduct.Contains("Inswing French Casement Screen") Then
            GoToToAddPlungerPinLocaton = True
        End If

        ' For the two inswing products, the flag is set again on the eight arched shapes and on
        ' Window. These products already pass the base rule, so the flag stays on for them either
        ' way.
        If ComponentProduct.Contains("Inswing Casement Screen") Or
           ComponentProduct.Contains("Inswing French Casement Screen") Then

            If SourceWindow.Shape = WindowTypes.ArchDblFrenchCsmtHalfCirEgg Or
               SourceWindow.Shape = WindowTypes.ArchDblFrenchCsmtHalfCirSemiCirc Or
               SourceWindow.Shape = WindowTypes.ArchPairFrenCsmtHalfCirEgg Or
               SourceWindow.Shape = WindowTypes.ArchPairFrenCsmtHalfCirSemiCirc Or
               SourceWindow.Shape = WindowTypes.ArchCsmtHalfCirEgg Or
               SourceWindow.Shape = WindowTypes.ArchCsmtHalfCirSemiCirc Or
               SourceWindow.Shape = WindowTypes.ArchSGDHalfCirEgg Or
               SourceWindow.Shape = WindowTypes.ArchSGDHalfCirSemiCirc Then GoToToAddPlungerPinLocaton = True
        End If
        If ComponentProduct.Contains("Inswing Casement Screen") Or
           ComponentProduct.Contains("Inswing French Casement Screen") Then
            If SourceWindow.Shape = WindowTypes.Window Then GoToToAddPlungerPinLocaton = True
        End If

        ' The overrides below apply in order, and the last one that matches wins. The combined
        ' wood model on casement or awning products turns the flag off, and so do Ultra
        ' sliding-window half or full screens.
        If ComponentModel.Contains("Glastra/Wood") And (ComponentProduct.Contains("Casement") Or ComponentProduct.Contains("Awning")) Then
            GoToToAddPlungerPinLocaton = False
        End If
        If ComponentProduct.Contains("Half Screen") And (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Sliding Window")) Then
            GoToToAddPlungerPinLocaton = False
        End If
        If ComponentProduct.Contains("Full Screen") And (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Sliding Window")) Then
            GoToToAddPlungerPinLocaton = False
        End If

        ' Specific Ultra cases turn the flag back on: a triple sliding full screen with the
        ' Traditional model, or a hung full screen with the DHStr-token model. For example, Ultra
        ' "Triple Sliding Window Full Screen" with Traditional is first switched off by the
        ' sliding-window rule and then back on here.
        If ComponentProduct.Contains("Full Screen") And ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Triple Sliding Window") And
        ComponentModel = "Traditional" Then GoToToAddPlungerPinLocaton = True
        If ComponentProduct.Contains("Full Screen") And (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Double Hung Full Screen") And
        ComponentModel = "Sterling") Then GoToToAddPlungerPinLocaton = True
        If ComponentProduct.Contains("Full Screen") And (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Single Hung Full Screen") And
        ComponentModel = "Sterling") Then GoToToAddPlungerPinLocaton = True
        ' A spring screen answer of "Yes" overrides every rule above and suppresses the
        ' plunger/pin question.
        If PPLFiltered = "Yes" Then GoToToAddPlungerPinLocaton = False

        ' The question is only revealed, never hidden, and visibility is fixed at this point.
        ' Setting the flag again below does not show it.
        If PlungerPinLocation IsNot Nothing Then
            If GoToToAddPlungerPinLocaton Then
                PlungerPinLocation.Visible = True
            End If
        End If


        ' For Ultra full screens with the three listed models, two plunger-location answer sets
        ' are shown and a third is hidden. The answers are indexed directly by name, and this only
        ' happens when the question already has a current answer.
        If ComponentProduct.Contains("Full Screen") And ConcatancatedSeries = "Ultra Series" And
        (ComponentModel = "Sterling" Or ComponentModel = "XL Sterling" Or ComponentModel = "Traditional") Then
            GoToToAddPlungerPinLocaton = True
            If PlungerPinLocation IsNot Nothing And PlungerPinLocation.CurrentAnswer IsNot Nothing Then
                PlungerPinLocation.Answers("Post 11/17 Plunger Locations").Visible = True
                PlungerPinLocation.Answers("Pre-11/17 Plunger Locations").Visible = True
                PlungerPinLocation.Answers("Post 6/07 Plunger Locations").Visible = False
            End If
        End If
        ' Outside the Ultra series, the same models hide all three dated answer sets and offer
        ' only the Standard/Current answer.
        If ComponentProduct.Contains("Full Screen") And Not ConcatancatedSeries = "Ultra Series" And
        (ComponentModel = "Traditional" Or ComponentModel = "XL Sterling" Or ComponentModel = "Sterling") Then
            GoToToAddPlungerPinLocaton = True
            If PlungerPinLocation IsNot Nothing And PlungerPinLocation.CurrentAnswer IsNot Nothing Then
                PlungerPinLocation.Answers("Post 11/17 Plunger Locations").Visible = False
                PlungerPinLocation.Answers("Pre-11/17 Plunger Locations").Visible = False
                PlungerPinLocation.Answers("Post 6/07 Plunger Locations").Visible = False

                PlungerPinLocation.Answers("Standard/Current").Visible = True
            End If
        End If

        ' The flag value here can come from the base rules or from the two blocks just above. For
        ' this exact series name it also reduces the answers to Standard/Current.
        If ConcatancatedSeries = "Forgent Series" And GoToToAddPlungerPinLocaton Then
            If PlungerPinLocation IsNot Nothing And PlungerPinLocation.CurrentAnswer IsNot Nothing Then
                PlungerPinLocation.Answers("Post 11/17 Plunger Locations").Visible = False
                PlungerPinLocation.Answers("Pre-11/17 Plunger Locations").Visible = False
                PlungerPinLocation.Answers("Post 6/07 Plunger Locations").Visible = False

                PlungerPinLocation.Answers("Standard/Current").Visible = True
            End If
        End If

        ' PPLFiltered now holds the plunger/pin location choice. Any answer containing "Custom"
        ' opens the individual plunger and pin sub-questions.
        PPLFiltered = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Plunger/Pin Location", True, "")
        If PPLFiltered.Contains("Custom") Then
            IsCustomPPLTL = False
            IsCustomPPLBL = False
            IsCustomPPLPIN = False
            IsCustomPPL711 = False
            ' A custom answer that also contains "711" adds the bottom plungers after the branch
            ' below, whatever that branch decided.
            If PPLFiltered.Contains("711") Then IsCustomPPL711 = True

            'If Reversible Operating Sliding Window Half Screen Then no top plunger for F/F/F or F/F/A (Sterling, XL Sterling, Traditional) or (Classic, Heritage, and Vista Luxe)
            If (ComponentProduct.Contains("Double Hung") Or ComponentProduct.Contains("Single Hung")) And
               ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
               ComponentModel = "Sterling" Then
                ' Only the first matching branch applies. The hung full-screen branches on a
                ' Window shape choose by model name. For example, the model given all three flags
                ' gets top plungers, bottom plungers and pins, while a hung full screen whose
                ' model is not listed falls to the generic full-screen branch and gets bottom
                ' plungers and pins.
                IsCustomPPLBL = True
            ElseIf (ComponentProduct.Contains("Double Hung") Or ComponentProduct.Contains("Single Hung")) And
               ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
               ComponentModel = "XL Sterling" Then
                IsCustomPPLTL = True
                IsCustomPPLBL = True
            ElseIf (ComponentProduct.Contains("Double Hung") Or ComponentProduct.Contains("Single Hung")) And
               ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
               ComponentModel = "Majesta" Then
                IsCustomPPLTL = True
                IsCustomPPLBL = True
            ElseIf (ComponentProduct.Contains("Double Hung") Or ComponentProduct.Contains("Single Hung")) And
               ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
               ComponentModel = "Magnum" Then
                IsCustomPPLTL = True
                IsCustomPPLBL = True
                IsCustomPPLPIN = True
            ElseIf (ComponentProduct.Contains("Double Hung") Or ComponentProduct.Contains("Single Hung")) And
               ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
               ComponentModel = "Old World Classic" Then
                IsCustomPPLTL = True
                IsCustomPPLBL = True
                IsCustomPPLPIN = True
            ElseIf ComponentProduct.Contains("Full Screen") And SourceWindow.Shape = WindowTypes.Window And
                Not (ConcatancatedSeries.Contains("Forgent") And ComponentProduct.Contains("Sliding Window")) Then
                ' This generic full-screen branch on a Window shape excludes only sliding windows
                ' in the first restricted series. Those fall through to the later branches.
                IsCustomPPLBL = True
                IsCustomPPLPIN = True
            ElseIf ComponentProduct.Contains("Full Screen") And SourceWindow.Shape <> WindowTypes.Window And
                (ConcatancatedSeries.Contains("Heritage") Or ConcatancatedSeries.Contains("Ultra")) Then
                ' Heritage and Ultra full screens on any non-Window shape get top and bottom
                ' plungers but no pins.
                IsCustomPPLTL = True
                IsCustomPPLBL = True
            ElseIf ComponentProduct.Contains("Half Screen") And (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Sliding Window")) Then
                ' Ultra sliding-window half screens get no plunger or pin sub-questions. Only the
                ' 711 rule can still add the bottoms.
                IsCustomPPLTL = False
                IsCustomPPLBL = False
                IsCustomPPLPIN = False
            ElseIf ComponentProduct.Contains("Half Screen") And Not (ConcatancatedSeries = "Ultra Series" And ComponentProduct.Contains("Sliding Window")) Then
                IsCustomPPLBL = True
            ElseIf ComponentProduct.Contains("Half Screen") Then
                IsCustomPPLBL = True
            ElseIf (ComponentProduct.Contains("Inswing Casement Screen") Or ComponentProduct.Contains("Inswing French Casement Screen")) _
                    And SourceWindow.Shape = WindowTypes.Window Then
                IsCustomPPLBL = True
                IsCustomPPLPIN = True
            Else
                ' Any custom case that no branch matched, including non-full, non-half products,
                ' gets top and bottom plungers.
                IsCustomPPLTL = True
                IsCustomPPLBL = True
            End If
            ' A single flag controls each left/right pair: TL shows both top plungers, and BL
            ' shows both bottom plungers.
            If IsCustomPPLTL Then If TopLeftPlungerLocation IsNot Nothing Then TopLeftPlungerLocation.Visible = True
            If IsCustomPPLBL Then If BottomLeftPlungerLocation IsNot Nothing Then BottomLeftPlungerLocation.Visible = True
            If IsCustomPPLTL Then If TopRightPlungerLocation IsNot Nothing Then TopRightPlungerLocation.Visible = True
            If IsCustomPPLBL Then If BottomRightPlungerLocation IsNot Nothing Then BottomRightPlungerLocation.Visible = True
            If IsCustomPPLPIN Then
                If ScreenPinLocationLeft IsNot Nothing Then ScreenPinLocationLeft.Visible = True
                If ScreenPinLocationRight IsNot Nothing Then ScreenPinLocationRight.Visible = True
            End If
            If IsCustomPPL711 Then
                If BottomRightPlungerLocation IsNot Nothing Then BottomRightPlungerLocation.Visible = True
                If BottomLeftPlungerLocation IsNot Nothing Then BottomLeftPlungerLocation.Visible = True
            End If
        End If

        ' In VB, And binds tighter than Or, so the series condition applies only to "Double
        ' Sliding Window Full Screen". The other three products show the cross bar in every
        ' series.
        If ComponentProduct = "Double Hung Full Screen" Or
           ComponentProduct = "Single Hung Full Screen" Or
           ComponentProduct = "Pocket Window Full Screen" Or
           ComponentProduct = "Double Sliding Window Full Screen" And ConcatancatedSeries.Contains("Forgent") = False Then
            If CrossBarLocation IsNot Nothing Then CrossBarLocation.Visible = True
        End If

        ' Only a cross bar answer containing "Custom" opens the special cross bar question.
        CrossBarFiltered = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Cross Bar Location", True, "")
        If CrossBarFiltered.Contains("Custom") Then
            If SpecialCrossBarLocation IsNot Nothing Then SpecialCrossBarLocation.Visible = True
        End If
        'Filters the product options based on their dependencies
        'Framed Retractable Door Screen does not have a corresponding Component Parts screen product
        If ComponentProduct = "Sliding Door Screen" Or
           ComponentProduct = "Sliding Door Sliding Screen" Or
           ComponentProduct = "Exterior Door Sliding Screen" Then
            ' Three door products get the handle question. The special handle question depends on
            ' the handle's own current backend name, read directly from the question rather than
            ' from the window.
            If HandleLocation IsNot Nothing Then HandleLocation.Visible = True
            If HandleLocation.CurrentAnswerBackendName.Contains("Custom") Then 'v4.2311 Changed to contains
                'v4.5642
                If SpecialHandleLocation IsNot Nothing Then SpecialHandleLocation.Visible = True
            End If
        End If

        ' The handle choice is read back from the window. A custom value turns the
        ' screen-operation stage on even when no operation type is assigned below.
        HandleFiltered = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Handle Location", True, "")

        Dim b711Screen As Boolean = False


        If HandleFiltered.Contains("Custom") Then 'v4.23011 Changed to contains

            ShowScreenOperation = True

            ' Both conditions must hold: the product contains "Double Hung " with its trailing
            ' space, and it also contains "Door".
            If ComponentProduct.Contains("Double Hung ") AndAlso ComponentProduct.Contains("Door") Then b711Screen = True


            If b711Screen Then
                If Screen711 IsNot Nothing Then Screen711.Visible = True
            End If


        End If

        ' Door products decide the operation type through checks that are not exclusive, so the
        ' last assignment wins. For example, a swinging door screen in either listed series first
        ' gets the sliding type and is then overwritten with "Door Swinging".
        If ComponentProduct.Contains("Door Sliding Screen") Or
           ComponentProduct.Contains("Door Swinging Screen") Then

            ' Every door sliding or swinging product also opens the panels-wide question.
            bOpSlideP = True

            If ConcatancatedSeries.Contains("Teutonic") _
                Or ConcatancatedSeries.Contains("Forgent") Then

                ShowScreenOperation = True
                ScreenOperationType = "Teutonic Sliding"
            End If

            If ComponentProduct.Contains("Door Swinging Screen") Then
                ShowScreenOperation = True
                ScreenOperationType = "Door Swinging"
            End If

            ' A door sliding screen in the Classic, Heritage, Ultra or Vista series gets the "Door
            ' Sliding" type, replacing any earlier type.
            If ComponentProduct.Contains("Door Sliding Screen") _
                And (ConcatancatedSeries.Contains("Classic") _
                    Or ConcatancatedSeries.Contains("Heritage") _
                    Or ConcatancatedSeries.Contains("Ultra") _
                    Or ConcatancatedSeries.Contains("Vista")) Then

                ShowScreenOperation = True
                ScreenOperationType = "Door Sliding"
            End If

        ElseIf _
            ComponentProduct.Contains("Casement") _
            And Not ComponentProduct.Contains("French Casement") Then

            ' Non-French casement products get an operation only when they are swinging screens.
            If ComponentProduct.Contains("Swinging Screen") _
                Then

                ShowScreenOperation = True
                ScreenOperationType = "Casement Swinging"
            End If


        ElseIf ComponentProduct = "French Casement Push Out Swinging Screen" _
            And IsArchedShape Then

            ' The French push-out swinging screen gets an operation only on the eight arched
            ' shapes. On a plain Window it gets none.
            ShowScreenOperation = True
            ScreenOperationType = "French Casement Swinging"


        ElseIf (ComponentProduct = "Triple Sliding Window Half Screen" OrElse ComponentProduct = "Triple Sliding Window Retractable Screen") _
            AndAlso (ConcatancatedSeries.Contains("Classic") OrElse ConcatancatedSeries.Contains("Heritage") OrElse ConcatancatedSeries.Contains("Ultra") OrElse ConcatancatedSeries.Contains("Vista")) Then

            ' Triple sliding half or retractable screens need one of the listed series, while the
            ' quad equivalents below apply in any series.
            ShowScreenOperation = True
            ScreenOperationType = "Triple Sliding Window Half"

        ElseIf ComponentProduct = "Quad Sliding Window Half Screen" OrElse ComponentProduct = "Quad Sliding Window Retractable Screen" Then

            ShowScreenOperation = True
            ScreenOperationType = "Quad Sliding Window Half"
        End If
        ' Sliding-door sliding screens offer 2 to 4 panels, or only 2 to 3 when the model contains
        ' "Viewport". Swinging door screens offer 1 or 2. An exterior door sliding screen matches
        ' neither rule, so the question is shown with every answer hidden.
        If bOpSlideP Then
            If NumberOfPanelsWide IsNot Nothing Then
                NumberOfPanelsWide.HideAllAnswers()
                If ComponentProduct.Contains("Sliding Door Sliding Screen") And Not ComponentModel.Contains("Viewport") Then
                    NumberOfPanelsWide.Answers.SetVisible(True, "2")
                    NumberOfPanelsWide.Answers.SetVisible(True, "3")
                    NumberOfPanelsWide.Answers.SetVisible(True, "4")
                ElseIf ComponentProduct.Contains("Sliding Door Sliding Screen") And ComponentModel.Contains("Viewport") Then
                    NumberOfPanelsWide.Answers.SetVisible(True, "2")
                    NumberOfPanelsWide.Answers.SetVisible(True, "3")
                End If
                If ComponentProduct.Contains("Door Swinging Screen") Then
                    NumberOfPanelsWide.Answers.SetVisible(True, "1")
                    NumberOfPanelsWide.Answers.SetVisible(True, "2")
                End If
                NumberOfPanelsWide.Visible = True
            End If
        End If
        If ShowScreenOperation Then
            If ScreenOperation IsNot Nothing Then
                Dim NumFiltered As String
                ' The panel count is read back from the window. For swinging doors, this value
                ' alone picks between the single and the paired answer sets.
                NumFiltered = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Number of Panels Wide", True, "")

                ScreenOperation.HideAllAnswers()
                ' Each operation type maps to one fixed pair of answers. A swinging door with a
                ' panel count other than "1" or "2", such as "" when nothing is chosen, matches no
                ' branch and shows no answer.
                If ScreenOperationType = "Teutonic Sliding" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "Left to Right OSV")
                    ScreenOperation.Answers.SetVisible(True, "Right to Left OSV")
                ElseIf ScreenOperationType = "Door Sliding" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "Left to Right OSV")
                    ScreenOperation.Answers.SetVisible(True, "Right to Left OSV")
                ElseIf ScreenOperationType = "Door Swinging" And NumFiltered = "1" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "L")
                    ScreenOperation.Answers.SetVisible(True, "R")
                ElseIf ScreenOperationType = "Door Swinging" And NumFiltered = "2" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "LR-L")
                    ScreenOperation.Answers.SetVisible(True, "LR-R")
                ElseIf ScreenOperationType = "Casement Swinging" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "L")
                    ScreenOperation.Answers.SetVisible(True, "R")
                ElseIf ScreenOperationType = "French Casement Swinging" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "L")
                    ScreenOperation.Answers.SetVisible(True, "R")
                ElseIf ScreenOperationType = "Triple Sliding Window Half" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "AFA-L")
                    ScreenOperation.Answers.SetVisible(True, "AFA-R")
                ElseIf ScreenOperationType = "Quad Sliding Window Half" Then
                    'Show only two options
                    ScreenOperation.Answers.SetVisible(True, "AFFA-L")
                    ScreenOperation.Answers.SetVisible(True, "AFFA-R")


                End If

                ' ScreenOperation is shown whenever the stage is enabled, even if no branch
                ' revealed an answer.
                ScreenOperation.Visible = True
            End If
        End If

        ' Every question is validated once more after all visibility changes, in cascade order.
        ' SpringScreen is not in this list because it was validated earlier, right after its
        ' filtering.
        ValidateCurrentQuestion(Series, Nothing)
        ValidateCurrentQuestion(SubCategory, Nothing)
        ValidateCurrentQuestion(IncludeWoodParts, Nothing)
        ValidateCurrentQuestion(Model, Nothing)
        ValidateCurrentQuestion(UnitHinging, Nothing)
        ValidateCurrentQuestion(PlungerPinLocation, Nothing)
        ValidateCurrentQuestion(HandleLocation, Nothing)
        ValidateCurrentQuestion(CrossBarLocation, Nothing)
        ValidateCurrentQuestion(TopLeftPlungerLocation, Nothing)
        ValidateCurrentQuestion(BottomLeftPlungerLocation, Nothing)
        ValidateCurrentQuestion(TopRightPlungerLocation, Nothing)
        ValidateCurrentQuestion(BottomRightPlungerLocation, Nothing)
        ValidateCurrentQuestion(ScreenPinLocationLeft, Nothing)
        ValidateCurrentQuestion(ScreenPinLocationRight, Nothing)
        ValidateCurrentQuestion(SpecialHandleLocation, Nothing)
        ValidateCurrentQuestion(Screen711, Nothing)
        ValidateCurrentQuestion(SpecialCrossBarLocation, Nothing)
        ValidateCurrentQuestion(NumberOfPanelsWide, Nothing)
        ValidateCurrentQuestion(ScreenOperation, Nothing)
    End Sub

#End Region

End Class
