' Computes manufacturing values for a window unit from the answers given on it and its parent: a
' product sequence code, a tape color and a profile description. Each function reads backend
' answer values through GetQuestionCurrentBackEndValue and classifies the unit with the CC_ checks
' before choosing a result. ReturnProductSequenceCode_Vinyl works in layers. It builds a lookup
' key, fetches a code from the table, and then lets series-specific branches and a final shape
' check overwrite that code, so the last assignment wins. The other two functions start from a
' default value ("Black" or "UNKNOWN") and replace it only when their answers qualify.
Imports System.Text.RegularExpressions
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Imports WeltaRia.DataAccessLayer
Imports TormeVex
Imports ZALDETIA.Services.WindowClassLibrary
Imports WeltaRia.PK.Common
Imports WeltaRia.PKLibrary.Parameter_Functions

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Manufacturing Tab"

    ''' <summary>
    ''' Works in four stages, and a later stage overwrites an earlier one. First an If/ElseIf chain
    ''' picks the key ProductTypeName and a table lookup turns it into a code. Then Teutonic and
    ''' Forgent Series units replace that code with fixed strings. Forgent FenTech units are
    ''' replaced again with a radius code. Last, any other-shape unit gets the custom-shape code
    ''' whatever came before.
    ''' </summary>
    Private Shared Function ReturnProductSequenceCode_Vinyl(ByVal Common As VSACommon, ByVal oWindow As Window)

        'This fucntion will return the Product Sequence code from the table based
        'on the entries the user made into the Window

        Dim ProductTypeName As String
        Dim SCType As String
        Dim ProSeqCode As String = ""
        Dim SeriesName As String
        Dim TreeProduct As String
        Dim WindowProduct As String

        'set object to main window
        oWindow = GetParentWindow(oWindow)

        'get values
        SeriesName = oWindow.SeriesName.ToString
        ' This flag is only used by the Latitude Series branch below; the Forgent block calls
        ' CC_IsFenTechUnit again on its own.
        Dim Fentech As Boolean = CC_IsFenTechUnit(oWindow)
        ' TreeProduct feeds the default lookup key and the Contains tests, while WindowProduct
        ' drives the exact-match branches and the Teutonic and Forgent Select Case blocks.
        TreeProduct = CustomString("ReturnProductTreeName", , oWindow)
        WindowProduct = CustomString("ReturnWindowProductName", , oWindow)

        'Change to Get from the Product Sequence Code Table
        SCType = "Product Sequence Code"
        ' This is the default key, e.g. SeriesName "Latitude Series" with TreeProduct "Casement"
        ' gives "Latitude Series-Casement". Any branch of the chain below that matches replaces
        ' it.
        ProductTypeName = SeriesName & "-" & TreeProduct

        ' The product type's text form is compared with "SingleSlidingDoor" for Latitude sidelites
        ' and with "DoubleHung" for the Forgent cottage override.
        Dim tmpPT As String = oWindow.ProductType.ToString
        ' Despite its name, this holds the "Unit Type" answer, which is tested for "Glass Only",
        ' "Screen Only" and "Component Part Kit".
        Dim WindowReplace As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        Dim ReplacementItem As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
        Dim Model As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        'Center Picture is Replacement Sash + Frame and Sash Only
        Dim Hinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim CenterPic As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True)
        ' The sill answer comes from the parent wrapping's Casing-Jambs-Trim group, not from the
        ' window itself. Only the Teutonic swinging and entrance door cases read it.
        Dim SillAndHandle As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

        'If it is a Standalone with Glass selected then use Glass
        If CC_IsStandAloneComponentPartsGlass(oWindow) Then
            ' Forcing "Glass Only" sends the unit to the "Loose Glass" key, unless the FenTech
            ' Latitude branch matches first. It also keeps the Teutonic and Forgent blocks from
            ' replacing the looked-up code.
            WindowReplace = "Glass Only"
        End If

        Dim isOtherShape As Boolean = CC_IsOtherShape(oWindow)

        'date 5/31/2007
        If Model = "Replacement : 3 1/4" & Chr(34) & " Frame" Or Model = "Replacement : 1 7/16" & Chr(34) & " Sash" Then
            ' Chr(34) is a double quote, so the key becomes e.g. "Latitude
            ' Series-Casement-Replacement : 3 1/4" Frame". Every branch below except the Cottage
            ' one replaces the whole key rather than extending it.
            ProductTypeName = ProductTypeName & "-" & Model
        End If

        'set vars for less coding
        If Fentech And SeriesName = "Latitude Series" Then
            ' Only the first matching branch of this chain applies. A FenTech Latitude unit takes
            ' this key even when its unit type is "Glass Only".
            ProductTypeName = "Latitude Series-Fentech"
            'If Replacement item is Exterior Swinging Door Set to Exterior Swinging Door
            If WindowProduct = "Exterior Swinging Door" Then
                ' The test reads WindowProduct, not the Replacement Item answer.
                ProductTypeName = "Latitude Series-Exterior Swinging Door"
            End If
            'check for Glass Only and Screen Only
        ElseIf WindowReplace = "Glass Only" Or ReplacementItem = "Glass Only" Then
            'If the Item is only Glass Only or Screen Only then get seperate product codes
            ProductTypeName = "Loose Glass"
        ElseIf WindowReplace = "Screen Only" Or ReplacementItem = "Screen Only" Then
            ' Screen Only is tested after Glass Only. If one answer says glass and the other says
            ' screen, the unit gets "Loose Glass".
            ProductTypeName = "Loose Screen"
        ElseIf SeriesName = "Latitude Series" And (oWindow.Shape.ToString() <> "Rectangle") Then

            ' The tests run in this order. A tree product containing none of the three words keeps
            ' the default SeriesName-TreeProduct key.
            If TreeProduct.Contains("Casement") Then
                ProductTypeName = oWindow.SeriesName.ToString & "-Casement Radius"
            ElseIf TreeProduct.Contains("Double Hung") Then
                ProductTypeName = oWindow.SeriesName.ToString & "-Double Hung Radius"
            ElseIf TreeProduct.Contains("Single Hung") Then
                ProductTypeName = oWindow.SeriesName.ToString & "-Single Hung Radius"
            End If

        ElseIf SeriesName = "Latitude Series" And tmpPT = "SingleSlidingDoor" And TreeProduct.Contains("Transom") = False Then
            ' Only rectangular Latitude units reach this branch, because non-rectangular ones were
            ' caught by the branch above.
            ProductTypeName = oWindow.SeriesName.ToString & "-Sliding Door Sidelite"

        ElseIf SeriesName = "Windquest Series" And (oWindow.Shape.ToString() <> "Rectangle") Then
            ' Every non-rectangular Windquest unit shares this one key, whatever its tree product.
            ProductTypeName = oWindow.SeriesName.ToString & "-Radius"
        ElseIf (TreeProduct = "Casement" Or TreeProduct = "Awnings") And Hinging = "S" Then
            ' A Casement or Awnings tree product with hinging "S" is keyed as a picture unit.
            ProductTypeName = oWindow.SeriesName.ToString & "-Casement/Awning Picture"
            'date 6/21/2007
        ElseIf (TreeProduct = "Casement Bow" Or TreeProduct = "Casement Bay") And Hinging = "S" Then
            ' Casement bows and bays with hinging "S" share the same picture key as single
            ' casements.
            ProductTypeName = oWindow.SeriesName.ToString & "-Casement/Awning Picture"
            'date 5/28/2007
        ElseIf TreeProduct = "Double Hung Bay" And CenterPic = "Yes" And WindowProduct = "Double Hung Studio-Replacement : 3 1/4" & Chr(34) & " Frame" Then
            ' The whole WindowProduct goes into the key, e.g. "<series>-Double Hung
            ' Studio-Replacement : 3 1/4" Frame".
            ProductTypeName = oWindow.SeriesName.ToString & "-" & WindowProduct
        ElseIf (WindowProduct = "Double Hung" Or WindowProduct = "Double Hung-Replacement : 3 1/4" & Chr(34) & " Frame" Or _
                WindowProduct = "Single Hung") AndAlso oWindow.Dimensions("Sash Split") IsNot Nothing AndAlso oWindow.Dimensions("Sash Split").CurrentAnswer IsNot Nothing AndAlso (oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("Cottage") Or oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("Custom")) Then
            'If the window is a Cottage Double Hung Sash split will say "Cottage" instead of the user having to select "Cottage"
            ProductTypeName += "-Cottage"
        End If

        Dim Delim As String
        ProSeqCode = ""
        Delim = "-"
        ' Looks up the Product Sequence Code table by the key, split on "-". The series blocks
        ' below keep this result only when none of their cases assigns a code.
        ProSeqCode = CommonConstants.PK_LookupAttribute(oWindow, "245", SCType, ProductTypeName, Delim)

        'Added topwindow options to NewGenApp
        If SeriesName = "Teutonic Series" Then
            ' Teutonic Series component kits get a fixed code. Glass Only and Screen Only units
            ' keep the code looked up for the loose keys.
            If (WindowReplace = "Component Part Kit") Then
                ProSeqCode = "T992 Loose Component Parts"
            ElseIf WindowReplace <> "Glass Only" And WindowReplace <> "Screen Only" And WindowReplace <> "Component Part Kit" Then
                ' A WindowProduct not listed here keeps the looked-up code. Most cases pick an NA
                ' code and switch to the EU code when Model contains "European".
                Select Case WindowProduct
                    Case "Fixed"
                        ProSeqCode = "T600 NA Fixed"
                        If Model.Contains("European") Then
                            ProSeqCode = "T615 EU Fixed"
                        End If
                    Case "Tilt-Turn"

                        ' These six hinging values share the tilt-turn codes and "VH" picks the
                        ' hopper codes. Any other hinging falls back to the fixed-unit codes.
                        Select Case Hinging
                            Case "TNL", "TNR", "IL", "IR", "SMTNL", "SMTNR"
                                ProSeqCode = "T605 NA Tilt Turns"
                                If Model.Contains("European") Then
                                    ProSeqCode = "T620 EU Tilt Turns"
                                End If
                            Case "VH"
                                ProSeqCode = "T610 NA Hoppers"
                                If Model.Contains("European") Then
                                    ProSeqCode = "T625 EU Hoppers"
                                End If
                            Case Else
                                ProSeqCode = "T600 NA Fixed"
                                If Model.Contains("European") Then
                                    ProSeqCode = "T615 EU Fixed"
                                End If
                        End Select
                    Case "Tilt-Slide Door"
                        ProSeqCode = "T700 NA Tilt-Slide patio door"
                        If Model.Contains("European") Then
                            ProSeqCode = "T730 EU Tilt-Slide patio door"
                        End If
                    ' Pane count picks single versus French door: one glass is a single door, two
                    ' is a French door.
                    Case "Swinging Door"

                        ' A pane count other than 1 or 2 (for example 0 or 3) matches the empty
                        ' Case Else and leaves the looked-up code.
                        Select Case oWindow.glass.Count
                            Case 1
                                ' Only the exact answer "Thermally Broken Aluminum Sill" picks the
                                ' aluminum code. Any other sill, including an empty answer, picks
                                ' the plain door code.
                                Select Case SillAndHandle
                                    Case "Thermally Broken Aluminum Sill"
                                        ProSeqCode = "T705 NA Single Door/Aluminum"
                                        If Model.Contains("European") Then
                                            ProSeqCode = "T735 EU Single Door/Aluminum"
                                        End If
                                    Case Else
                                        ProSeqCode = "T710 NA Single Door"
                                        If Model.Contains("European") Then
                                            ProSeqCode = "T740 EU Single Door"
                                        End If
                                End Select
                            Case 2
                                Select Case SillAndHandle
                                    Case "Thermally Broken Aluminum Sill"
                                        ProSeqCode = "T715 NA French Door/Aluminum"
                                        If Model.Contains("European") Then
                                            ProSeqCode = "T745 EU French Door/Aluminum"
                                        End If
                                    Case Else
                                        ProSeqCode = "T720 NA French Door"
                                        If Model.Contains("European") Then
                                            ProSeqCode = "T750 EU French Door"

                                        End If
                                End Select
                            Case Else

                        End Select
                    Case "Entrance Door"
                        'Entrance Doors
                        Select Case oWindow.glass.Count
                            ' Only a one-pane door with one of the two listed sills gets a code,
                            ' and both codes are EU codes whatever the Model. Every other
                            ' combination keeps the looked-up code.
                            Case 1
                                Select Case SillAndHandle
                                    Case "Thermally Broken Aluminum Sill"
                                        ProSeqCode = "T760 EU Entrance Door/Aluminum"
                                    Case "ADA-compliant w/ Thermal Break"
                                        ProSeqCode = "T755 EU Entrance Door/ADA"
                                End Select
                        End Select
                    ' All four sliding door product names map to the same code.
                    Case "SingleSlidingDoor"
                        ProSeqCode = "F780 - Complementary Forgent - Glastra Sliding Patio Door"
                    Case "DoubleSlidingDoor"
                        ProSeqCode = "F780 - Complementary Forgent - Glastra Sliding Patio Door"
                    Case "TripleSlidingDoor"
                        ProSeqCode = "F780 - Complementary Forgent - Glastra Sliding Patio Door"
                    Case "QuadSlidingDoor"
                        ProSeqCode = "F780 - Complementary Forgent - Glastra Sliding Patio Door"
                    Case "Sliding Door Transom"
                        ' A transom gets its code only for this exact Model; any other model keeps
                        ' the looked-up code.
                        If Model = "Complementary Forgent - Glastra" Then
                            ProSeqCode = "F781 - Complementary Forgent - Glastra Rectangle SP Transom"
                        End If
                End Select
            End If
        End If

        'THE FOLLOWING CODE WAS SLIGHTLY ALTERED TO ACCOUNT FOR THE THREE NEW 
        '"Forgent"/Manufacturing 2.0 OPTIONS.  THIS CODE IS SUPPOSED TO EVALUATE THE ORIGINAL 
        '"Forgent" OPTIONS, BUT WILL EVALUATE FOR BOTH NEW AND OLD OPTIONS;
        '****************************************************************************
        If SeriesName = "Forgent Series" Then
            ' The Forgent Series block mirrors the Teutonic one: component kits get a fixed code,
            ' loose glass and screens keep the looked-up code, and other units are chosen by
            ' WindowProduct.
            If (WindowReplace = "Component Part Kit") Then
                ProSeqCode = "F991 Loose Component Parts"
            ElseIf WindowReplace <> "Glass Only" And WindowReplace <> "Screen Only" And WindowReplace <> "Component Part Kit" Then

                'Case when creating a Double Hung Cottage option from the "import" command
                Dim DHSash As Dimension = oWindow.Dimensions("Sash Split")

                ' Override is True only for the DoubleHung product type with a Sash Split backend
                ' name containing "Cottage" or "Custom". AndAlso keeps CurrentAnswer from being
                ' read for other types.
                Dim Override As Boolean = False
                If tmpPT = "DoubleHung" AndAlso DHSash.CurrentAnswer IsNot Nothing AndAlso _
                   (DHSash.CurrentAnswer.BackendName.Contains("Cottage") Or DHSash.CurrentAnswer.BackendName.Contains("Custom")) Then
                    Override = True
                End If

                'Added topwindow options to NewGenApp
                If Model.Contains("Glastra/Wood") Then
                    ' Models containing "Glastra/Wood" take the wood codes here and all other
                    ' models take the codes in the Else block. Within each block, CC_IsForgent2_0
                    ' picks the N/C variant of each product.
                    Select Case WindowProduct
                        Case "Casement", "Awnings"
                            ProSeqCode = "F175 Wood/Glastra Csmt/Awning"
                        Case "Casement/Awning Picture Sash Set"
                            ProSeqCode = "F180 Wood/Glastra Csmt Sash Set"
                        Case "Casement/Awning Direct Set"
                            ProSeqCode = "F170 Wood/Glastra Csmt Direct Set"
                        Case "Double Hung"
                            ' Double Hung has four outcomes: 2.0 or not, crossed with the cottage
                            ' Override, e.g. 2.0 with Override gives the N/C cottage code.
                            If CC_IsForgent2_0(oWindow) Then
                                If Override Then
                                    ProSeqCode = "F293 Wood/Glastra N/C Cottage DH"
                                Else
                                    ProSeqCode = "F290 Wood/Glastra N/C Double Hung"
                                End If

                            Else
                                If Override Then
                                    ProSeqCode = "F193 Wood/Glastra Cottage DH"
                                Else
                                    ProSeqCode = "F190 Wood/Glastra Double Hung"
                                End If

                            End If
                        Case "Double Hung Studio Sash Set"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F295 Wood/Glastra N/C DH Sash Set"

                            Else
                                ProSeqCode = "F195 Wood/Glastra Double Hung Sash Set"

                            End If
                        Case "Double Hung Direct Set"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F285 Wood/Glastra N/C DH Direct Set"
                            Else
                                ProSeqCode = "F185 Wood/Glastra DH Direct Set"
                            End If

                        Case "Sliding Window"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F300 Wood/Glastra N/C Sliding Unit"
                            Else
                                ProSeqCode = "F200 Wood/Glastra Sliding Unit"
                            End If

                        Case "Triple Sliding Window"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F303 Wood/Glastra N/C Triple Slide"
                            Else
                                ProSeqCode = "F243 Wood/Glastra Triple Slide"
                            End If
                    End Select
                    ' For casements and awnings, the mulls of the unit's sub-mull group are
                    ' scanned. A flush mull with hinging "S" assigns the same code that the Select
                    ' Case above already gave these two products.
                    If WindowProduct = "Casement" Or WindowProduct = "Awnings" Then
                        'check mulls(pic sash set) for flush mulls
                        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                        Dim firstMullOption As String = ""
                        If smg IsNot Nothing Then
                            For Each m As Mull In smg.Mulls
                                If m.SelectedMullOption IsNot Nothing Then
                                    ' firstMullOption keeps the last selected option seen so far,
                                    ' so a mull with no selection is tested with the previous
                                    ' mull's option.
                                    firstMullOption = m.SelectedMullOption.BackendName
                                End If
                                If firstMullOption = "Flush Mull" AndAlso Hinging = "S" Then
                                    ProSeqCode = "F175 Wood/Glastra Csmt/Awning"
                                End If
                            Next
                        End If
                    End If
                Else
                    ' The non-wood Forgent codes follow the same product and 2.0 structure as the
                    ' wood block above.
                    Select Case WindowProduct
                        Case "Casement", "Awnings"
                            ProSeqCode = "F105 Glastra Csmt/Awning"
                        Case "Casement/Awning Picture Sash Set"
                            ProSeqCode = "F110 Glastra Csmt Sash Set"
                        Case "Casement/Awning Direct Set"
                            ProSeqCode = "F100 Glastra Csmt Directset"
                        Case "Double Hung"
                            If CC_IsForgent2_0(oWindow) Then
                                If Override Then
                                    ProSeqCode = "F273 Glastra N/C DH Cottage"
                                Else
                                    ProSeqCode = "F270 Glastra N/C Double Hung"
                                End If

                            Else
                                If Override Then
                                    ProSeqCode = "F123 Glastra DH Cottage"
                                Else
                                    ProSeqCode = "F120 Glastra Double Hung"
                                End If

                            End If
                        Case "Double Hung Studio Sash Set"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F275 Glastra N/C DH Sash Set"

                            Else
                                ProSeqCode = "F125 Glastra DH Sash Set"

                            End If
                        Case "Double Hung Direct Set"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F265 Glastra N/C DH Directset"

                            Else
                                ProSeqCode = "F115 Glastra DH Directset"

                            End If
                        Case "Sliding Window"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F280 Glastra N/C Sliding Unit"
                            Else
                                ProSeqCode = "F130 Glastra Sliding Unit"
                            End If

                        Case "Triple Sliding Window"
                            If CC_IsForgent2_0(oWindow) Then
                                ProSeqCode = "F283 Glastra N/C Triple Slide"
                            Else
                                ProSeqCode = "F133 Glastra Triple Slide"
                            End If
                    End Select
                    ' This uses the same mull scan as the wood block, with the non-wood
                    ' casement/awning code.
                    If WindowProduct = "Casement" Or WindowProduct = "Awnings" Then
                        'check mulls(pic sash set) for flush mulls
                        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                        Dim firstMullOption As String = ""
                        If smg IsNot Nothing Then
                            For Each m As Mull In smg.Mulls
                                If m.SelectedMullOption IsNot Nothing Then
                                    firstMullOption = m.SelectedMullOption.BackendName
                                End If
                                If firstMullOption = "Flush Mull" AndAlso Hinging = "S" Then
                                    ProSeqCode = "F105 Glastra Csmt/Awning"
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            'Add in logic for Glastra Radius(F255 has been obsoleted yet it will remain in the catalog)
            If CC_IsFenTechUnit(oWindow) Then
                ' This runs outside the Unit Type tests. Every FenTech Forgent unit gets a radius
                ' code here, replacing even the component kit or loose glass code. The two flags
                ' give four codes.
                If Model.Contains("Glastra/Wood") Then
                    If CC_IsForgent2_0(oWindow) Then
                        'New code (to 2.0 version on 3/14/2011)
                        ProSeqCode = "F305 Glastra/Wood N/C Radius & GEO"
                    Else
                        'Old code
                        ProSeqCode = "F250 Glastra/Wood Radius & GEO"
                    End If
                Else
                    If CC_IsForgent2_0(oWindow) Then
                        'New code (to 2.0 version on 3/14/2011)
                        ProSeqCode = "F310 Glastra N/C Radius & GEO"
                    Else
                        'Old code
                        ProSeqCode = "F260 Glastra Radius & GEO"
                    End If
                End If
            End If
        End If

        ' Applied last and for every series, so an other-shape unit always returns this code.
        If isOtherShape Then
            ProSeqCode = "V999 - Vinyl Custom Other Shape Unit"
        End If

        Return ProSeqCode

    End Function


    ''' <summary>
    ''' Starts from "Black". Standalone aluminum extrusions, tested first, take the Extrusion
    ''' Component Parts "Tape Applied" answer, and standalone wood parts take the Component Parts
    ''' one. Outside those two cases, every path, including the date check, leaves the color at
    ''' "Black".
    ''' </summary>
    Public Shared Function ReturnPDLBarTapeColor(ByVal oWindow As Window) As String
        Dim Color As String
        Dim week As Single
        Dim year As Single
        Dim weekQuestion As Question
        Dim yearQuestion As Question
        Dim AnswerYear As Answer
        Dim AnswerWeek As Answer
        Dim yearString As String
        Dim weekString As String

        'Some Standalone Component Aluminum Extrusions should pick up their tape color based on the manufacturing date
        '"Black" or "Clear"
        Dim GlassSpacer As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Spacer", True)
        ' The internal spacer answer is read from the grille application's questions, not from a
        ' question group of the window.
        Dim InternalSpacerAnswer As String = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Internal Spacers"), True)
        Dim ProdType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        Dim isStandAloneExt As Boolean = CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow)
        Dim isStandAloneWood As Boolean = CC_IsStandAloneComponentPartsWoodPart(oWindow)
        Dim AnswerTapeExt As String = GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Tape Applied", True)
        Dim AnswerTapeWood As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Tape Applied", True)
        Dim calcValue As Single

        'default to "Black"
        Color = "Black"

        If isStandAloneExt Then
            ' Aluminum extrusions will pick Tape up from the question
            If AnswerTapeExt IsNot Nothing Then
                Color = AnswerTapeExt
            End If
        ElseIf isStandAloneWood = True Then
            'Wood component parts kits now have a tape color question . the wood parts will pick up the tape color
            If AnswerTapeWood IsNot Nothing Then
                Color = AnswerTapeWood
            End If

        Else
            If ProdType = "Sash Only" And oWindow.SeriesName <> "VistaLuxe Collection" Then
                ' The week is the FloatValue of the answer whose text equals the current backend
                ' value. The last such match wins, and the week stays 0 when none matches.
                weekQuestion = oWindow.QuestionGroups("Unit").Questions("Month Produced")
                weekString = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Month Produced", True)
                week = 0.0F
                For Each AnswerWeek In weekQuestion.Answers
                    If AnswerWeek.ToString = weekString Then
                        week = AnswerWeek.FloatValue
                    End If
                Next

                yearQuestion = oWindow.QuestionGroups("Unit").Questions("Year Produced")
                yearString = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Year Produced", True)
                year = 0.0F
                ' The year is found the same way and stays 0 without a match.
                For Each AnswerYear In yearQuestion.Answers
                    If AnswerYear.ToString = yearString Then
                        year = AnswerYear.FloatValue
                    End If
                Next


                'Check Week
                calcValue = 0.0F
                ' The value is built by string concatenation and then converted to Single. For
                ' example, year 2018 and week 3 give "2018" & "0" & "3" = 201803, and week 12
                ' gives 201812. With no matched answers the result is "000", which is 0.
                If week < 10 Then
                    calcValue = year & 0 & week
                Else
                    calcValue = year & week
                End If

                ' A unit produced before the 201802 mark, e.g. year 2017 and week 11 giving
                ' 201711, lands here; both inner tests also give "Black".
                If calcValue < 201802 Then
                    Color = "Black"
                    If InternalSpacerAnswer = "Black" Then
                        Color = "Black"
                    ElseIf InternalSpacerAnswer = "" And GlassSpacer = "Black" Then
                        Color = "Black"
                    End If

                End If
            End If
        End If

        Return Color
    End Function

    ''' <summary>
    ''' Only standalone aluminum or vinyl extrusion parts can get a description; all other units
    ''' return "UNKNOWN". The Component Profile answer is passed to PKProfileData, and the second
    ''' "|"-separated field, trimmed, has its leading code stripped off.
    ''' </summary>
    Public Shared Function ReturnProfileDescription(ByVal oCommon As VSACommon, ByVal oWindow As Window) As String
        'this function will check the database first for a profile description(I am hard coding this table now
        ' for the sake of time) second for the window in question
        ' it will use the WindowDL2.revealProfile value to find the description for the label
        ' the description returned here should match the description used to prefix the profiledata in the PKOL algorithm
        Dim str As String = "UNKNOWN"
        Dim DescriptionValue As String
        Dim isExtrusion As Boolean = CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow)
        Dim isVinylExtrusion As Boolean = CC_IsStandAloneComponentPartsVinylExtrusion(oWindow)
        Dim MassageData As String
        Dim Answer As String

        DescriptionValue = ""
        Answer = ""
        If isExtrusion = True Or isVinylExtrusion = True Then
            If isExtrusion = True Then
                ' Aluminum is tested first, so a unit that is both kinds reads the aluminum group.
                Answer = GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Component Profile", True)
            ElseIf isVinylExtrusion = True Then
                Answer = GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Component Profile", True)
            End If

            If Answer IsNot Nothing Then
                MassageData = Answer
                Dim data() As String
                If MassageData <> "" Then
                    data = Split(PKProfileData(oWindow, MassageData), "|")
                    ' UBound greater than 0 means a second field exists. Output with no "|" leaves
                    ' the result "UNKNOWN".
                    If UBound(data) > 0 Then
                        DescriptionValue = Trim(data(1))
                        If Not DescriptionValue = "UNKNOWN" And Not DescriptionValue = "" Then
                            ' Mid is 1-based. For "AB123- Sill Liner" the 6th character is "-", so
                            ' the text from the 8th on, "Sill Liner", is returned. A dash in 7th
                            ' place skips one more character. With a dash in neither position the
                            ' result stays "UNKNOWN".
                            If Mid(DescriptionValue, 6, 1) = "-" Then
                                str = Mid(DescriptionValue, 8)
                            ElseIf Mid(DescriptionValue, 7, 1) = "-" Then
                                str = Mid(DescriptionValue, 9)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Returns "UNKNOWN" for every case that did not reach a stripped description.
        Return str
    End Function

#End Region

End Class
