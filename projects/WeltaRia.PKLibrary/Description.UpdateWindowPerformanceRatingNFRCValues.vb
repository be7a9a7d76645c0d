' Computes a window's energy performance ratings by turning its configuration answers into search
' keys and reading the best-scoring row from the NFRC attribute table. The method first lets the
' base implementation run. It then gathers question answers and maps them onto the values the
' table stores, and a large Select on the product tree picks a product code. For each glass
' subunit it builds one or two Attr3 search strings, sometimes probing the table for alternative
' glass names before settling on one. Each string is queried as a prefix, and the returned rows
' are ranked on their first, third, second and fifth fields. The winner's 18 comma-separated
' fields are written to the window's performance rating values and to the Performance question
' group, and the Unit ID entry is then marked set or not set.
Option Explicit On
Option Strict Off

#If Not SILVERLIGHT Then
Imports System
Imports System.Data
Imports TormeVex.ZALDETIAEnumerables
Imports TormeVex.ZALDETIACollections
Imports TormeVex.ZALDETIAClasses
#End If

Partial Public Class Description
    Inherits NonCS_Description
    ''' <summary>
    ''' Only the topmost window of a unit is rated; calls for child units and for "Door System"
    ''' units return before anything is written. UValue, SHGC, CR, VT, AL and CPD are passed only to
    ''' the base call, and every rating written below comes from the table row instead. The winning
    ''' term is always padded to exactly 18 fields before output, so every call that gets past the
    ''' early exits rewrites the ratings listed at the end, using "-" when no usable row was found.
    ''' </summary>
    Public Overrides Sub UpdateWindowPerformanceRatingNFRCValues(ByVal window As WeltaRia.AWindow, ByVal UValue As Single, ByVal SHGC As Single, ByVal CR As Single, ByVal VT As Single, ByVal AL As Single, ByVal CPD As String)

        'Verify correct window passed in, find topmost parent of passed in window if incorrect
        Dim topmostWindow As WeltaRia.Window = window
        ' Follows ParentWindow links upward and stops at the first window whose parent is Nothing.
        ' A window that is already at the top leaves topmostWindow referring to the argument
        ' itself, which the reference test below depends on.
        Do While Not topmostWindow.ParentWindow Is Nothing
            topmostWindow = topmostWindow.ParentWindow
        Loop
        ' This is a reference comparison, not a value comparison. The method continues only when
        ' the window passed in is itself the top of its parent chain, so a call made for a nested
        ' unit does nothing at all, not even the base call.
        If window Is topmostWindow Then
        Else
            Exit Sub
        End If
        ' The test is an exact string match on SubUnitName. It sits before the base call, so for
        ' these units neither the base ratings nor the table lookup below touch the performance
        ' values.
        If window.SubUnitName = "Door System" Then
            Exit Sub
        End If

        ' run the callout
        Me.PopulateLegacyCallouts_SetProductCode(window)

        ' The base implementation runs first with the caller's values. Everything after this point
        ' writes the same rating entries again from the table row. Because the final term always
        ' has 18 fields, the values written here replace the base ones for every rating listed
        ' further down.
        MyBase.UpdateWindowPerformanceRatingNFRCValues(window, UValue, SHGC, CR, VT, AL, CPD)

        'Project specific U-Value information
        Dim attrOutputSearch As String = ""
        ' The table search matches three columns: Attr1 must equal attrOutputSearch, Attr2 must
        ' equal attrLocateSearch, and each string in alAttrSearchInput is matched against Attr3 as
        ' a prefix. All three are built further down, after the product code and the translations
        ' are known.
        Dim attrLocateSearch As String = ""
        Dim attrInputSearch As String = ""
        ' Holds one Attr3 search string for each glass subunit and bar size that the bar selection
        ' keeps. When the unit has no glass subunits it holds a single string built from
        ' unit-level values. Each entry is queried once in the best-match loop.
        Dim alAttrSearchInput As ArrayList

        Dim windowsetName As String = window.ParentWindowset.Name
        Dim baseSeries As String = window.SeriesName
        ' seriesName starts equal to baseSeries and is the first field of attrOutputSearch. Only
        ' one vinyl sliding-door branch below replaces it, so a change there affects the search
        ' key, while the branch tests and the description text keep using baseSeries.
        Dim seriesName As String = baseSeries
        Dim productLine As String = window.ProductConfiguration.ToString

        ' Answers are read as back-end strings by question group and question name. The
        ' comparisons below treat an empty string as "no answer", so an unanswered or hidden
        ' question leads to the same path as a blank answer.
        Dim performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Performance", "Performance", True, "")
        Dim operation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Operation", True, "")
        Dim model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
        Dim unitPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Unit Package", True, "")
        ' Each *Translation variable starts as a copy of its raw answer and is rewritten only
        ' where a rule below maps that answer to a table value. An answer that no rule matches
        ' goes into the search key unchanged.
        Dim unitPackageTranslation As String = unitPackage

        'Person Openings Code - Translated
        Dim personOpening As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Type", True, "")
        Dim openingTranslation As String = personOpening

        ' frameVsProfile holds the Frame Style answer. Only the exact strings tested in the series
        ' branches, such as "Flush", "Accent", "Accent Plus" and "Accent 2.0", produce a code. Any
        ' other answer leaves the code at its default.
        Dim frameVsProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Style", True, "")
        Dim clad As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Clad Profile", True, "")
        ' cladProfile is cleared unconditionally further down. The first field of attrLocateSearch
        ' is therefore always empty, whatever the Clad Profile answer is.
        Dim cladProfile As String = clad

        'set the sash constuction variable to the sash material question
        Dim sashConstruction As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", True, "")

        'Search Criteria
        Dim panelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", True, "")
        ' sashConstruction holds the Sash Material answer, while sashProfile holds the Sash
        ' Construction answer. sashProfile feeds only the stile-and-rail width rule: an answer
        ' containing "Fixed", or an empty answer on a "1 Lite Over 1 Lite" panel, keeps the 7/8"
        ' value.
        Dim sashProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Construction", True, "")
        ' Apart from the trees that are always operating, an empty Hinging answer is what marks a
        ' unit as fixed.
        Dim hingeSide As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True, "")
        ' Ends as either "Operating" or "Fixed". It is the third field of attrLocateSearch and
        ' also picks between code variants in many product branches, so changing the rule that
        ' sets it changes both the code and the search key.
        Dim runningTranslation As String = ""
        'Sidelight Operation
        Dim sideLightOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sidelite Operation", True, "")
        ' In the push-out branches, a hardware answer containing "Single" selects the
        ' single-hardware code instead of the multi-hardware one.
        Dim windowHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Hardware-Accessories", "Window Hardware", True, "")
        Dim stormCombination As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Hardware-Accessories", "Storm Window Combination", True, "")
        ' Ends as either "Yes" or "": any other storm answer is blanked below, so only a "Yes"
        ' answer reaches the fourth field of attrLocateSearch.
        Dim stormTranslation As String = stormCombination
        Dim glass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass", True, "")

        ' When the Glass answer is "Other", the Other Glass answer replaces it before anything
        ' else reads glass. The glazing class, the low-E, the gas and the description rules
        ' therefore all see the substituted text.
        If glass = "Other" Then
            glass = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Other Glass", True, "")
        End If

        ' glassTranslation starts as the raw thickness answer. It is rewritten to a glazing class
        ' only when that answer is "Offset/STC" or empty, and the result is the first field of
        ' every Attr3 string.
        Dim glassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Thickness", True, "")
        Dim glassTranslation As String = glassThickness
        ' A "Yes" answer forces the gas field to air for every glass subunit, ahead of the low-E
        ' argon rule.
        Dim highAltitude As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "High Altitude", True, "")
        Dim spacer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Spacer", True, "")
        ' spacerTranslation is rewritten below from the spacer finish. Each glass subunit can
        ' override it again when that subunit has no grille division.
        Dim spacerTranslation As String = spacer

        ' This is the back-end name of the grille application. Rules below compare it with "True
        ' Divided Lites", "Wood Removable", "Performance Divided Lites" and "Grids In Airspace";
        ' other names pass through to the grille style field unchanged.
        Dim grilleStyles As String = CSSharedFunctions.GetGrilleAppBackEndValue(window)
        Dim grilleStyleTranslation As String = grilleStyles

        ' These glass variables are set for each glass subunit inside the loop near the end. The
        ' unit-level key built when there are no glass subunits uses glassTypeTranslation while it
        ' is still the empty starting value.
        Dim glassType As String = ""
        Dim glassTypeTranslation As String = glassType
        Dim glassTint As String = ""
        Dim glassTintTranslation As String = glassTint
        Dim obscureGlass As String = ""
        Dim obscureGlassTranslation As String = obscureGlass

        ' determine if the product is a vinyl product line and if it has a radius head
        Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(window)
        ' isRadiusHead selects separate radius codes in the transom branches and, for an outswing
        ' door in two series, can remove the sill requirement.
        Dim isRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(window)
        Dim windowType As WindowTypes = window.WindowType
        Dim windowTypeTranslation As String = windowType.ToString
        ' Any Unit Type answer other than "Complete Unit" replaces the matched row with the blank
        ' 18-field row at the end, so such units always get "-" ratings.
        Dim unitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Unit Type", True, "")
        Dim sillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sill Type", True, "")
        Dim baseFrameSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Base Frame/Sill", True, "")
        ' Panel thickness is compared as display-style strings such as "2 1/4"", "2 1/8"" and "1
        ' 3/4"". An answer that matches none of these takes each branch's Else path or keeps the
        ' default code.
        Dim panelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Thickness", True, "")

        ' Declared once for the whole call and built up across glass subunits. It can become
        ' "AIR", "ARGON" or "AIR/ARGON", and it is appended after the glass text in the NFRC
        ' Description.
        Dim gasDescription As String = ""
        Dim gasTranslation As String = gasDescription

        Dim isVistaLuxeWoodCore As Boolean = CSSharedFunctions.CC_IsVistaLuxeWoodCore(window)
        Dim isComplementaryProducts As Boolean = CSSharedFunctions.CC_IsComplementaryProducts(window)

        'check to see if it is forgent 2.0 so that the stop spacer codes are the same
        Dim isForgent2_0 As Boolean = CSSharedFunctions.CC_IsForgent2_0(window)

        ' Stays empty except in one swinging-door branch for wood stile-and-rail units. It is the
        ' last field of every Attr3 string, so an empty value still leaves its trailing comma in
        ' place.
        Dim stileRailInfo As String = ""

        ' The door sill answer is read from the wrapping of the topmost window, not from the
        ' window itself. The wrapping must be a VSAWrapping, or Nothing, for the DirectCast on the
        ' next statement to succeed.
        Dim parentWrapping As AVSAWrapping = topmostWindow.ParentWrapping
        'door sill question is now casing version as well
        Dim doorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(DirectCast(parentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")

        Dim panelCount As Single
        If Not window.ParentWindowset Is Nothing AndAlso Not window.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            panelCount = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        ' Gathers the subunits that FindSubUnits returns for "Glass". Whether this list is empty
        ' decides between the per-subunit key loop and the single unit-level key. Its order
        ' decides which subunit is index 0 and which is index 1 in the insulated P1/P2 split.
        Dim glassSubUnitList As WindowList = New WindowList
        Dim glassSubunitWindow As WeltaRia.Window
        For Each glassSubunitWindow In CommonConstants.FindSubUnits(window, "Glass")
            glassSubUnitList.Add(glassSubunitWindow)
        Next

        ' The product tree name comes from the topmost window. It drives the operating test, the
        ' transom remap and the main code Select, and its upper-case form opens the NFRC
        ' Description.
        Dim productTree As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, topmostWindow)
        Dim productTreeTranslation As String = productTree

        Dim internalSpacers As String = ""
        Dim barSize As String = ""
        ' These hold the FloatValue of the bar size answers. Only their range matters: a value
        ' above 0 and below 1 goes to one table bucket, and a value of 1 or more goes to the
        ' other.
        Dim barSizeOver1 As Single = 0
        Dim barSize2 As String = ""
        Dim barSizeOver2 As Single = 0

        Dim grillApp As AGrilleApp = window.Grilleapp
        ' Each grille question is read only when it exists, has an answer and is visible. A hidden
        ' or missing question leaves its variable at "" or 0, and the later rules treat that as no
        ' bars.
        If Not grillApp Is Nothing Then
            Dim internalSpacersQuestion As Question
            Dim barSizeQuestion As Question
            Dim secondBarSizeQuestion As Question

            internalSpacersQuestion = grillApp.Questions("Internal Spacers")
            If Not internalSpacersQuestion Is Nothing Then
                If Not internalSpacersQuestion.CurrentAnswer Is Nothing Then
                    If internalSpacersQuestion.Visible Then
                        internalSpacers = internalSpacersQuestion.CurrentAnswer.BackendName
                    End If
                End If
            End If

            barSizeQuestion = grillApp.Questions("Bar Size")
            If Not barSizeQuestion Is Nothing Then
                If Not barSizeQuestion.CurrentAnswer Is Nothing Then
                    If barSizeQuestion.Visible Then
                        barSize = barSizeQuestion.CurrentAnswer.BackendName

                        ' Example: a Bar Size answer whose FloatValue is 0.875 is later mapped to
                        ' Translate - <1", and one of 1.25 to Translate - >=1". The back-end name
                        ' is kept as well, for the True Divided Lites availability check.
                        barSizeOver1 = barSizeQuestion.CurrentAnswer.FloatValue
                    End If
                End If
            End If

            secondBarSizeQuestion = grillApp.Questions("Second Bar Size")
            If Not secondBarSizeQuestion Is Nothing Then
                If Not secondBarSizeQuestion.CurrentAnswer Is Nothing Then
                    If secondBarSizeQuestion.Visible Then
                        barSize2 = secondBarSizeQuestion.CurrentAnswer.BackendName

                        barSizeOver2 = secondBarSizeQuestion.CurrentAnswer.FloatValue
                    End If
                End If
            End If

        End If

        Dim internalSpacersTranslation As String = internalSpacers
        Dim barSizeTranslate1 As String = barSize
        Dim barSizeTranslate2 As String = barSize2

        ' The listed trees, every tree whose name contains "Sliding Window", and folding,
        ' lift-and-slide and multi-slide units always count as operating. A Tilt-Turn Transom
        ' counts only when its Frame Type does not contain "Direct Set", and each bay tree counts
        ' only with its matching wood product type.
        If productTree = "Double Hung" Or productTree = "Single Hung" Or productTree = "Pocket Window" Or productTree = "Sash Kits" _
                Or productTree.Contains("Sliding Window") _
                Or (productTree = "Double Hung Bay" And window.ProductType = ProductTypes.WoodDoubleHungBay) _
                Or (productTree = "Single Hung Bay" And window.ProductType = ProductTypes.WoodSingleHungBay) _
                Or productTree = "Tilt-Turn" Or productTree = "Tilt-Turn Picture" _
                Or (productTree = "Tilt-Turn Transom" And Not personOpening.Contains("Direct Set")) _
                Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(window) Or CSSharedFunctions.CC_IsLiftandSlide(window) _
                Or CSSharedFunctions.CC_IsMultiSlide(window) Then
            ' Example: a "Casement" unit is not in the list. With an empty Hinging answer it
            ' becomes Fixed; with any hinging answer it is Operating, unless CC_IsAllStat reports
            ' it as all stationary.
            runningTranslation = "Operating"
        ElseIf hingeSide = "" Or CSSharedFunctions.CC_IsAllStat(window) Then
            runningTranslation = "Fixed"
        Else
            runningTranslation = "Operating"
        End If

        'if glass is triple - Triple Glazed
        'If glass contains single - single glazed
        'if glass is not empty - double glazed
        If glassThickness = "Offset/STC" Then
            ' An "Offset/STC" thickness is rated as double glazed. Any other non-empty thickness
            ' answer is left in glassTranslation unchanged and goes into the key as it is.
            glassTranslation = "Double Glazed"
        ElseIf glassThickness = "" Then
            ' With no thickness answer the class is inferred from the glass text. Triple is tested
            ' before single, and any other non-empty glass counts as double. Empty glass leaves
            ' glassTranslation empty, and it then also fails every later glazing-class test.
            If CSSharedFunctions.CC_IsTripleGlazed(window) Or glass.Contains("Triple") Then
                glassTranslation = "Triple Glazed"
            ElseIf glass.Contains("Single") Then
                glassTranslation = "Single Glazed"
            Else
                If glass <> "" Then
                    glassTranslation = "Double Glazed"
                End If
            End If
        End If

        'Bar Size
        If barSize <> "" Then
            ' Example: a FloatValue of 0.75 gives Translate - <1", and 1.0 gives Translate - >=1".
            ' A value of 0 or below keeps the raw back-end name for the first bar.
            If barSizeOver1 < 1 And barSizeOver1 > 0 Then
                barSizeTranslate1 = "Translate - <1"""
            ElseIf barSizeOver1 >= 1 Then
                barSizeTranslate1 = "Translate - >=1"""
            End If
        End If

        If barSize2 <> "" Then
            ' Unlike the first bar, a second bar whose value is 0 or below is blanked instead of
            ' keeping its raw name. Because the bar selection below compares against "", that
            ' second bar then never gets a search string of its own.
            If barSizeOver2 < 1 And barSizeOver2 > 0 Then
                barSizeTranslate2 = "Translate - <1"""
            ElseIf barSizeOver2 >= 1 Then
                barSizeTranslate2 = "Translate - >=1"""
            Else
                barSizeTranslate2 = ""
            End If
        End If

        ' Both bar-size fields are cleared for these two grille styles. For True Divided Lites,
        ' the per-glass availability check later writes NOT AVAILABLE into a bar field whose size
        ' does not fit the glazing.
        If grilleStyles = "Wood Removable" Or grilleStyles = "True Divided Lites" Then
            barSizeTranslate1 = ""
            barSizeTranslate2 = ""
        End If

        ' VB evaluates And before Or, so this reads as (Performance Divided Lites with internal
        ' spacers other than "None" or empty) or Grids In Airspace. A Performance Divided Lites
        ' grille without spacers keeps its raw name in the key.
        If grilleStyles = "Performance Divided Lites" And (Not internalSpacers = "None" And Not internalSpacers = "") Or grilleStyles = "Grids In Airspace" Then
            grilleStyleTranslation = "Translate - Performance Divided Lites or Grids In Airspace"
        ElseIf grilleStyles = "Wood Removable" Then
            grilleStyleTranslation = "None"
        End If

        ' Any internal spacer answer other than "None" or empty, or a Grids In Airspace grille,
        ' maps to the single Any Color bucket. "None" blanks the field, and an empty answer stays
        ' empty.
        If Not internalSpacers = "None" And Not internalSpacers = "" Or grilleStyles = "Grids In Airspace" Then
            internalSpacersTranslation = "Translate - Any Color"
        ElseIf internalSpacers = "None" Then
            internalSpacersTranslation = ""
        End If

        ' Bronze and Champagne spacers are searched as aluminum. Mill Finish and Black spacers are
        ' searched as aluminum only under True Divided Lites and as stainless steel otherwise.
        ' Other finishes pass through raw.
        If spacer = "Bronze" Or spacer = "Champagne" Then
            spacerTranslation = "Translate - Aluminum"
        ElseIf spacer = "Mill Finish" Or spacer = "Black" Then
            If grilleStyles = "True Divided Lites" Then
                spacerTranslation = "Translate - Aluminum"
            Else
                spacerTranslation = "Translate - Stainless Steel"
            End If
        End If
        ' Because of this, attrLocateSearch always begins with a comma. For example, a Wood sash
        ' material on an operating unit with a "Yes" storm answer gives ",Wood,Operating,Yes".
        cladProfile = ""
        ' A "No Package" answer becomes an empty third field of attrOutputSearch, so it matches
        ' the same rows as a unit with no package answer.
        If unitPackage = "No Package" Then
            unitPackageTranslation = ""
        End If
        ' Keeps only "Yes" and the empty answer. For example, a "No" storm answer produces the
        ' same locate key as no answer at all.
        If Not stormCombination = "Yes" And Not stormCombination = "" Then
            stormTranslation = ""
        End If

        ' Swinging and sliding door transoms in the three listed series whose model contains
        ' "Crank Out" or "Push Out" are looked up as casement/awning transoms. Only
        ' productTreeTranslation changes; productTree still feeds the description text.
        If productTree = "Swinging Door Transom" Or productTree = "Sliding Door Transom" Then
            If baseSeries = "Heritage Series" Or _
              baseSeries = "Ultra Series" Or _
              baseSeries = "Classic Series" Then
                If model.Contains("Crank Out") Or _
                    model.Contains("Push Out") Then
                    productTreeTranslation = "Casement/Awning Transom"
                End If
            End If
        End If

        If productTree = "Casement/Awning Corner Units" Then
            ' Casement/awning corner units that CC_IsCasementAwningTransom recognises take the
            ' transom branch of the Select below instead of falling to Case Else.
            If CSSharedFunctions.CC_IsCasementAwningTransom(window) Then
                'Code necessary to make transom price point work
                productTreeTranslation = "Casement/Awning Transom"
            End If
        End If

        ' The code starts as "Start" and keeps that value whenever a branch finds no matching
        ' series, model or frame style. Such units then search for Attr1 rows that carry "Start".
        ' "n/a" is the value the branches set explicitly when a unit is not to be rated.
        Dim GlassTypeTranslatedText As String = "Start"
        ' Only the stile-and-rail checks in the door branches set this to "Yes", and only when the
        ' unit has no glass at all. It is the fourth field of attrOutputSearch.
        Dim woodPanelOnly As String = ""
        ' The Select uses the possibly remapped tree name. The first matching Case wins, and Case
        ' Else gives "n/a", so a tree that appears in no Case is never rated.
        Select Case productTreeTranslation
            ' Casement codes depend on the vinyl flag, then the series, then the model text, the
            ' running state and the hardware, tested in that order. A vinyl unit of an unlisted
            ' series keeps "Start".
            Case "Casement", "Casement Bow", "Casement Bay"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Forgent Series" Then
                        GlassTypeTranslatedText = "FBV"
                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        ' Contains("Push Out") also matches the EP and XL push-out models. Those
                        ' get a first-pass code here, and the second Select below remaps them.
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "UAC"
                            Else
                                If windowHardware.Contains("Single") Then
                                    GlassTypeTranslatedText = "UCS"
                                Else
                                    GlassTypeTranslatedText = "UCM"
                                End If
                            End If
                        Else
                            GlassTypeTranslatedText = "UTC"
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "TAC"
                            Else
                                If windowHardware.Contains("Single") Then
                                    GlassTypeTranslatedText = "TCS"
                                Else
                                    GlassTypeTranslatedText = "TCM"
                                End If
                            End If
                        Else
                            GlassTypeTranslatedText = "TCC"
                        End If

                    ElseIf baseSeries = "VistaLuxe Collection" Then
                        If isVistaLuxeWoodCore Then
                            GlassTypeTranslatedText = "n/a"
                        Else
                            ' Only the exact frame styles listed produce a code. For example, an
                            ' "Accent" frame is not rated, while an unlisted frame style keeps
                            ' "Start".
                            If frameVsProfile = "Flush" Then
                                GlassTypeTranslatedText = "VCA"
                            ElseIf frameVsProfile = "Accent" Then
                                GlassTypeTranslatedText = "n/a"
                            ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                                GlassTypeTranslatedText = "VCC"
                            End If
                        End If
                    ElseIf baseSeries = "Vivante Windows and Doors" Then
                        GlassTypeTranslatedText = "n/a"
                    End If
                    'Casement/Awning Window translation codes
                    If model.Contains("EP Crank Out") Or model.Contains("XL Crank Out") Then
                        ' Second pass for EP and XL crank-out models: only UTC has an EP/XL
                        ' equivalent, and any other first-pass code, including "Start", becomes
                        ' "n/a". Example: an operating unit whose first pass gave UTC ends as UBC,
                        ' and a fixed one as UBB.
                        Select Case GlassTypeTranslatedText
                            Case "UTC"
                                If runningTranslation = "Fixed" Then
                                    GlassTypeTranslatedText = "UBB"
                                Else
                                    GlassTypeTranslatedText = "UBC"
                                End If
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    ElseIf model.Contains("EP Push Out") Or model.Contains("XL Push Out") Then
                        ' Second pass for EP and XL push-out models. The multi-hardware and
                        ' single-hardware codes map to their own EP/XL codes, the fixed code UAC
                        ' maps to the same result as the multi one, and anything else becomes
                        ' "n/a".
                        Select Case GlassTypeTranslatedText
                            Case "UCM"
                                GlassTypeTranslatedText = "UBE"
                            Case "UCS"
                                GlassTypeTranslatedText = "UBF"
                            Case "UAC"
                                GlassTypeTranslatedText = "UBE"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    End If
                End If
            ' Follows the Casement branch, with two differences: the non-push-out path also splits
            ' on running state, and the EP/XL second pass below uses its own mapping table.
            Case "Awnings"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Forgent Series" Then
                        ' For the one vinyl series that has awning codes, fixed units and
                        ' operating units get different codes.
                        If runningTranslation = "Fixed" Then
                            GlassTypeTranslatedText = "FBV"
                        Else
                            GlassTypeTranslatedText = "FAV"
                        End If
                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "UAC"
                            Else
                                If windowHardware.Contains("Single") Then
                                    GlassTypeTranslatedText = "UAS"
                                Else
                                    GlassTypeTranslatedText = "UAM"
                                End If
                            End If
                        Else
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "UTC"
                            Else
                                GlassTypeTranslatedText = "UTA"
                            End If
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "TAC"
                            Else
                                If windowHardware.Contains("Single") Then
                                    GlassTypeTranslatedText = "TAS"
                                Else
                                    GlassTypeTranslatedText = "TAM"
                                End If
                            End If
                        Else
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "TCC"
                            Else
                                GlassTypeTranslatedText = "TCA"
                            End If
                        End If

                    ElseIf baseSeries = "VistaLuxe Collection" Then

                        ' Wood-core units are never rated here. For the others, the fixed and
                        ' operating paths repeat the same frame-style test but produce different
                        ' code families.
                        If isVistaLuxeWoodCore Then
                            GlassTypeTranslatedText = "n/a"
                        Else
                            If runningTranslation = "Fixed" Then
                                If frameVsProfile = "Flush" Then
                                    GlassTypeTranslatedText = "VCA"
                                ElseIf frameVsProfile = "Accent" Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                                    GlassTypeTranslatedText = "VCC"
                                End If
                            Else
                                If frameVsProfile = "Flush" Then
                                    GlassTypeTranslatedText = "VAA"
                                ElseIf frameVsProfile = "Accent" Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                                    GlassTypeTranslatedText = "VAC"
                                End If
                            End If
                        End If
                    End If
                    'Awning Window translation codes
                    If model.Contains("EP Crank Out") Or model.Contains("XL Crank Out") Then
                        ' Awning second pass for EP and XL crank-out models. The operating code
                        ' UTA and the code UTC each have an EP/XL equivalent, with UTC further
                        ' split by running state; every other code becomes "n/a".
                        Select Case GlassTypeTranslatedText
                            Case "UTA"
                                GlassTypeTranslatedText = "UBA"
                            Case "UTC"
                                If runningTranslation = "Fixed" Then
                                    GlassTypeTranslatedText = "UBB"
                                Else
                                    GlassTypeTranslatedText = "UBC"
                                End If
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    ElseIf model.Contains("EP Push Out") Or model.Contains("XL Push Out") Then
                        ' Awning push-out second pass: the multi-hardware, single-hardware and
                        ' fixed codes each map to their own EP/XL code, and anything else becomes
                        ' "n/a".
                        Select Case GlassTypeTranslatedText
                            Case "UAM"
                                GlassTypeTranslatedText = "UBG"
                            Case "UAS"
                                GlassTypeTranslatedText = "UBH"
                            Case "UAC"
                                GlassTypeTranslatedText = "UBE"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    End If
                End If
            ' Direct-set units are coded only for two series. Wood-core units take the VG* pair
            ' and others the VD* pair. Frame styles outside the listed ones keep "Start".
            Case "Direct Set", "Direct Set Corner Units"
                If baseSeries = "VistaLuxe Collection" Then

                    If isVistaLuxeWoodCore Then
                        If frameVsProfile = "Flush" Then
                            GlassTypeTranslatedText = "VGA"
                        ElseIf frameVsProfile = "Accent Match Casement/Awning" Or frameVsProfile = "Accent Match Door" Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                            GlassTypeTranslatedText = "VGC"
                        End If
                    Else
                        If frameVsProfile = "Flush" Then
                            GlassTypeTranslatedText = "VDA"
                        ElseIf frameVsProfile = "Accent Match Casement/Awning" Or frameVsProfile = "Accent Match Door" Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                            GlassTypeTranslatedText = "VDC"
                        End If
                    End If
                ElseIf baseSeries = "Vivante Windows and Doors" Then
                    GlassTypeTranslatedText = "ARD"
                End If

                'French Casement Window
            Case "French Casement"
                ' Unlike Casement, vinyl French casements are never rated, and there is no
                ' single-hardware variant. Operating push-outs always take the multi-hardware
                ' code.
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "UAC"
                            Else
                                GlassTypeTranslatedText = "UCM"
                            End If
                        Else
                            GlassTypeTranslatedText = "UTC"
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                        If model.Contains("Push Out") Then
                            If runningTranslation = "Fixed" Then
                                GlassTypeTranslatedText = "TAC"
                            Else
                                GlassTypeTranslatedText = "TCM"
                            End If
                        Else
                            GlassTypeTranslatedText = "TCC"
                        End If
                    ElseIf baseSeries = "Vivante Windows and Doors" Then
                        GlassTypeTranslatedText = "n/a"
                    End If

                    'French Casement Window translation codes
                    If model.Contains("EP Crank Out") Or model.Contains("XL Crank Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "UTC"
                                If runningTranslation = "Fixed" Then
                                    GlassTypeTranslatedText = "UBB"
                                Else
                                    GlassTypeTranslatedText = "UBC"
                                End If
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    ElseIf model.Contains("EP Push Out") Or model.Contains("XL Push Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "UCM"
                                GlassTypeTranslatedText = "UBE"
                            Case "UCS"
                                GlassTypeTranslatedText = "UBF"
                            Case "UAC"
                                GlassTypeTranslatedText = "UBE"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    End If

                End If
            ' Picture units carry no running-state or hardware variant in the first pass. The
            ' EP/XL crank-out pass still splits UTC by running state.
            Case "Casement/Awning Picture"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Push Out") Then
                            GlassTypeTranslatedText = "UAC"
                        Else
                            GlassTypeTranslatedText = "UTC"
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                        If model.Contains("Push Out") Then
                            GlassTypeTranslatedText = "TAC"
                        Else
                            GlassTypeTranslatedText = "TCC"
                        End If
                    ElseIf baseSeries = "Vivante Windows and Doors" Then
                        If model.Contains("Push Out") Then
                            GlassTypeTranslatedText = "ARC"
                        End If
                    End If
                    'Casement/Awning Picture Window translation codes
                    If model.Contains("EP Crank Out") Or model.Contains("XL Crank Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "UTC"
                                If runningTranslation = "Fixed" Then
                                    GlassTypeTranslatedText = "UBB"
                                Else
                                    GlassTypeTranslatedText = "UBC"
                                End If
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    ElseIf model.Contains("EP Push Out") Or model.Contains("XL Push Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "UAC"
                                GlassTypeTranslatedText = "UBE"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    End If
                End If

            ' Sash Set openings get codes by series and model. Other openings are tested for
            ' Direct Set and for OGEE or Beveled frame types. A vinyl unit of an unlisted series
            ' keeps "Start".
            Case "Casement/Awning Transom"

                'Code necessary to make transom price point work
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    End If
                    'start changes to fix price points 
                ElseIf personOpening = "Sash Set" Then
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Push Out") Then

                            GlassTypeTranslatedText = "UAC"
                        Else
                            ' A radius head selects its own crank-out code. In the EP/XL pass,
                            ' both that code and the flat one map to UBB whatever the running
                            ' state.
                            If isRadiusHead Then
                                GlassTypeTranslatedText = "URC"
                            Else
                                GlassTypeTranslatedText = "UTC"
                            End If
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                        If model.Contains("Push Out") Then
                            GlassTypeTranslatedText = "TAC"
                        Else
                            GlassTypeTranslatedText = "TCC"
                        End If
                    ElseIf baseSeries = "Vivante Windows and Doors" Then
                        GlassTypeTranslatedText = "n/a"
                    End If

                    If model.Contains("EP Crank Out") Or model.Contains("XL Crank Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "URC"
                                GlassTypeTranslatedText = "UBB"
                            Case "UTC"
                                GlassTypeTranslatedText = "UBB"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    ElseIf model.Contains("EP Push Out") Or model.Contains("XL Push Out") Then
                        Select Case GlassTypeTranslatedText
                            Case "UAC"
                                GlassTypeTranslatedText = "UBE"
                            Case Else
                                GlassTypeTranslatedText = "n/a"
                        End Select
                    End If
                    'end changes to fix price points
                Else
                    ' Direct Set transoms are coded for two series groups. Another opening whose
                    ' Frame Type contains OGEE or Beveled is coded only for the first series, and
                    ' any other case keeps "Start".
                    If personOpening = "Direct Set" Then
                        If baseSeries = "Ultra Series" Then
                            GlassTypeTranslatedText = "UDS"
                        ElseIf baseSeries = "Heritage Series" _
                               Or baseSeries = "Classic Series" Then
                            GlassTypeTranslatedText = "TCD"
                        End If
                    ElseIf baseSeries = "Ultra Series" And (personOpening.Contains("OGEE") Or personOpening.Contains("Beveled")) Then
                        GlassTypeTranslatedText = "UOD"
                    End If
                End If

            Case "Casement/Awning Picture Sash Set"
                If baseSeries = "Forgent Series" Then
                    GlassTypeTranslatedText = "FBV"

                End If

            Case "Casement/Awning Direct Set"
                If baseSeries = "Forgent Series" Then
                    GlassTypeTranslatedText = "FCV"

                End If

            ' Both inswing casement trees use the same mapping: two series get codes, and every
            ' other series and every vinyl unit is "n/a".
            Case "Inswing Casement"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If baseSeries = "Ultra Series" Then
                        GlassTypeTranslatedText = "UCI"
                    ElseIf baseSeries = "Heritage Series" Then
                        GlassTypeTranslatedText = "TCI"
                    Else
                        GlassTypeTranslatedText = "n/a"
                    End If
                End If

            Case "Inswing French Casement"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If baseSeries = "Ultra Series" Then
                        GlassTypeTranslatedText = "UCI"
                    ElseIf baseSeries = "Heritage Series" Then
                        GlassTypeTranslatedText = "TCI"
                    Else
                        GlassTypeTranslatedText = "n/a"
                    End If
                End If

            ' Model text is tested in order, so a model whose name contains two of the tested
            ' words gets the code of the first one listed.
            Case "Double Hung"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"

                    ElseIf baseSeries = "Forgent Series" Then
                        ' The model test comes before the 2.0 flag, so a unit that matches both
                        ' gets the first code. Otherwise a 2.0 unit gets FMV and other units FDV.
                        If model.Contains("Glastra/Wood") Then
                            GlassTypeTranslatedText = "FKV"

                        ElseIf isForgent2_0 Then
                            GlassTypeTranslatedText = "FMV"
                        Else
                            GlassTypeTranslatedText = "FDV"
                        End If
                    End If

                Else
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Traditional") Then
                            GlassTypeTranslatedText = "UTF"
                        ElseIf model.Contains("Sterling") Then
                            GlassTypeTranslatedText = "USD"
                        ElseIf model.Contains("Magnum") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Majesta") Then
                            GlassTypeTranslatedText = "UMA"
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                        Or baseSeries = "Classic Series" Then
                        If model.Contains("Traditional") Then
                            GlassTypeTranslatedText = "TDF"
                        ElseIf model.Contains("Sterling") Then
                            GlassTypeTranslatedText = "SDH"
                        ElseIf model.Contains("Magnum") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Majesta") Then
                            GlassTypeTranslatedText = "TMA"
                        ElseIf model.Contains("Old World") Then
                            GlassTypeTranslatedText = "TWC"
                        End If
                    End If
                End If

            ' Single hung maps most like double hung, but the first listed model is "n/a" here for
            ' both series groups.
            Case "Single Hung"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        If model.Contains("Traditional") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Sterling") Then
                            GlassTypeTranslatedText = "USD"
                        ElseIf model.Contains("Magnum") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Majesta") Then
                            GlassTypeTranslatedText = "UMA"
                        End If
                    ElseIf baseSeries = "Heritage Series" _
                          Or baseSeries = "Classic Series" Then
                        If model.Contains("Traditional") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Sterling") Then
                            GlassTypeTranslatedText = "SDH"
                        ElseIf model.Contains("Magnum") Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf model.Contains("Majesta") Then
                            GlassTypeTranslatedText = "TMA"
                        ElseIf model.Contains("Old World") Then
                            GlassTypeTranslatedText = "TWC"
                        End If
                    End If
                End If

            ' The studio tree has no vinyl or "n/a" paths. A model outside the three tested words
            ' keeps "Start".
            Case "Double/Single Hung Studio"
                If baseSeries = "Ultra Series" Then
                    If model.Contains("Traditional") Then
                        GlassTypeTranslatedText = "UTF"
                    ElseIf model.Contains("Sterling") Then
                        GlassTypeTranslatedText = "USD"
                    ElseIf model.Contains("Majesta") Then
                        GlassTypeTranslatedText = "UMA"
                    End If
                ElseIf baseSeries = "Heritage Series" _
                        Or baseSeries = "Classic Series" Then
                    If model.Contains("Traditional") Then
                        GlassTypeTranslatedText = "TDL"
                    ElseIf model.Contains("Sterling") Then
                        GlassTypeTranslatedText = "SDH"
                    ElseIf model.Contains("Majesta") Then
                        GlassTypeTranslatedText = "TMA"
                    End If
                End If

            ' Only the two listed series are set to "n/a". Every other series keeps "Start", which
            ' then goes into attrOutputSearch as is.
            Case "Double Hung Studio", "Double Hung Transom"
                If baseSeries = "Latitude Series" Then
                    GlassTypeTranslatedText = "n/a"

                ElseIf baseSeries = "Windquest Series" Then
                    GlassTypeTranslatedText = "n/a"

                End If

            Case "Single Hung Studio", "Single Hung Transom"
                If baseSeries = "Latitude Series" Then
                    GlassTypeTranslatedText = "n/a"

                ElseIf baseSeries = "Windquest Series" Then
                    GlassTypeTranslatedText = "n/a"

                End If

            ' This branches first on Frame Type: "Sash Set", "Direct Set", or any answer
            ' containing "w/ Beveled Sill". The model text is tested next and the series last.
            Case "Double/Single Hung Transom"
                If personOpening = "Sash Set" Then
                    If model.Contains("Traditional") _
                    Or model.Contains("Sterling") _
                    Or model.Contains("Old World Classic") Then
                        If baseSeries = "Ultra Series" Then
                            ' The second tested model takes the radius code even without a radius
                            ' head. Two of the series use different radius codes but share the
                            ' non-radius code TDQ.
                            If isRadiusHead Or model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "URD"
                            Else
                                GlassTypeTranslatedText = "UDH"
                            End If
                        ElseIf baseSeries = "Classic Series" Then
                            If isRadiusHead Then
                                GlassTypeTranslatedText = "TDW"
                            Else
                                GlassTypeTranslatedText = "TDQ"
                            End If
                        ElseIf baseSeries = "Heritage Series" Then
                            If isRadiusHead Then
                                GlassTypeTranslatedText = "TFA"
                            Else
                                GlassTypeTranslatedText = "TDQ"
                            End If
                        End If
                    ElseIf model.Contains("Majesta") Then
                        If baseSeries = "Ultra Series" Then
                            GlassTypeTranslatedText = "UMB"
                        ElseIf baseSeries = "Heritage Series" Then
                            GlassTypeTranslatedText = "TMB"
                        End If
                    End If
                ElseIf personOpening = "Direct Set" Then
                    If model.Contains("Traditional") _
                        Or model.Contains("Sterling") Then
                        If baseSeries = "Ultra Series" Then
                            GlassTypeTranslatedText = "UDH"
                        ElseIf baseSeries = "Heritage Series" _
                            Or baseSeries = "Classic Series" Then
                            GlassTypeTranslatedText = "TDM"
                        End If
                    End If
                ElseIf personOpening.Contains("w/ Beveled Sill") Then
                    If model.Contains("Traditional") _
                    Or model.Contains("Sterling") Then
                        If baseSeries = "Ultra Series" Then
                            GlassTypeTranslatedText = "USS"
                        End If
                    End If
                End If

            ' Only one series gets a code for these studio and direct-set trees. Others keep
            ' "Start".
            Case "Double Hung Studio Sash Set"
                If baseSeries = "Forgent Series" Then
                    GlassTypeTranslatedText = "FDV"

                End If

            Case "Double Hung Direct Set"
                If baseSeries = "Forgent Series" Then
                    ' As in Double Hung, the model test precedes the 2.0 flag, and units that
                    ' match neither get FEV.
                    If model.Contains("Glastra/Wood") Then
                        GlassTypeTranslatedText = "FLV"
                    ElseIf isForgent2_0 Then
                        GlassTypeTranslatedText = "FNV"
                    Else
                        GlassTypeTranslatedText = "FEV"
                    End If


                End If

            ' The vinyl half sets "n/a" for two series whatever the running state. In the wood
            ' half, fixed and operating units differ only in the second series group's code for
            ' the first model.
            Case "Double Hung Bay"
                If isVinyl Then
                    If runningTranslation = "Fixed" Then
                        If baseSeries = "Latitude Series" Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf baseSeries = "Windquest Series" Then
                            GlassTypeTranslatedText = "n/a"
                        End If
                    Else
                        If baseSeries = "Latitude Series" Then
                            GlassTypeTranslatedText = "n/a"
                        ElseIf baseSeries = "Windquest Series" Then
                            GlassTypeTranslatedText = "n/a"
                        End If
                    End If
                Else
                    If runningTranslation = "Fixed" Then
                        If baseSeries = "Ultra Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "UTF"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "USD"
                            End If
                        ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "TDL"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "SDH"
                            End If
                        End If
                    Else
                        If baseSeries = "Ultra Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "UTF"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "USD"
                            End If
                        ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "TDF"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "SDH"
                            End If
                        End If
                    End If
                End If
            ' Every vinyl unit is "n/a" here. Operating wood units of the first tested model are
            ' "n/a" too, while fixed ones are coded.
            Case "Single Hung Bay"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If runningTranslation = "Fixed" Then
                        If baseSeries = "Ultra Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "UTF"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "USD"
                            End If
                        ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "TDF"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "SDH"
                            End If
                        End If
                    Else
                        If baseSeries = "Ultra Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "n/a"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "USD"
                            End If
                        ElseIf baseSeries = "Heritage Series" _
                              Or baseSeries = "Classic Series" Then
                            If model.Contains("Traditional") Then
                                GlassTypeTranslatedText = "n/a"
                            ElseIf model.Contains("Sterling") Then
                                GlassTypeTranslatedText = "SDH"
                            End If
                        End If
                    End If
                End If
            ' This Case matches only the exact tree name "Sliding Window". Non-vinyl units, and
            ' vinyl units outside the one listed series, keep "Start".
            Case "Sliding Window"
                If isVinyl Then
                    If baseSeries = "Forgent Series" Then
                        GlassTypeTranslatedText = "FFV"
                    End If
                End If


            Case "Single Sliding Window"

                ' The vinyl path is empty, so vinyl single sliders keep "Start".
                If isVinyl Then

                Else
                    If baseSeries = "Ultra Series" Then
                        ' The model must equal the listed string exactly, unlike the Contains
                        ' tests elsewhere. A model name with any extra text keeps "Start".
                        If model = "#916" Then
                            GlassTypeTranslatedText = "UJA"
                        End If
                    ElseIf baseSeries = "VistaLuxe Collection" Then
                        GlassTypeTranslatedText = "VJA"
                    End If
                End If
            Case "Sliders", "Double Sliding Window"
                ' Here the model text is tested before the series, so a Traditional model in a
                ' series outside the two groups keeps "Start" even when that series would
                ' otherwise get a code.
                If model.Contains("Traditional") Then
                    If baseSeries = "Ultra Series" Then
                        GlassTypeTranslatedText = "UTI"
                    ElseIf baseSeries = "Heritage Series" _
                        Or baseSeries = "Classic Series" Then
                        GlassTypeTranslatedText = "TDI"
                    End If
                ElseIf baseSeries = "Ultra Series" Then
                    If model = "#916" Then
                        GlassTypeTranslatedText = "UJA"
                    End If
                ElseIf baseSeries = "VistaLuxe Collection" Then
                    GlassTypeTranslatedText = "VJA"

                End If
            Case "Triple Sliders", "Triple Sliding Window"
                ' Triple sliders in two vinyl series are "n/a" or coded. Wood units follow the
                ' same rule as Single Sliding Window.
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Forgent Series" Then
                        GlassTypeTranslatedText = "FFV"
                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        If model = "#916" Then
                            GlassTypeTranslatedText = "UJA"
                        End If
                    ElseIf baseSeries = "VistaLuxe Collection" Then
                        GlassTypeTranslatedText = "VJA"

                    End If
                End If
            Case "Quad Sliding Window"
                ' As with single sliders, the vinyl path is empty and keeps "Start".
                If isVinyl Then

                Else
                    If baseSeries = "Ultra Series" Then
                        If model = "#916" Then
                            GlassTypeTranslatedText = "UJA"
                        End If
                    ElseIf baseSeries = "VistaLuxe Collection" Then
                        GlassTypeTranslatedText = "VJA"

                    End If
                End If
            Case "Single Slider"
                If baseSeries = "Latitude Series" Then
                    GlassTypeTranslatedText = "n/a"
                ElseIf baseSeries = "Windquest Series" Then
                    GlassTypeTranslatedText = "n/a"
                End If


            Case "Double Slider"
                If baseSeries = "Latitude Series" Then
                    GlassTypeTranslatedText = "n/a"
                ElseIf baseSeries = "Windquest Series" Then
                    GlassTypeTranslatedText = "n/a"

                End If
            ' Picture sliders are never rated, whatever the series or model.
            Case "Picture Sliders"
                GlassTypeTranslatedText = "n/a"

            Case "Tilt-Turn", "Tilt-Turn Picture", "Tilt-Turn Transom"
                ' The non-vinyl path codes two series and leaves the rest at "Start". The vinyl
                ' path only sets "n/a" for one series.
                If isVinyl Then
                    If baseSeries = "Teutonic Series" Then
                        GlassTypeTranslatedText = "n/a"

                    End If
                Else
                    If baseSeries = "Ultra Series" Then
                        GlassTypeTranslatedText = "UAG"
                    ElseIf baseSeries = "Heritage Series" Then
                        GlassTypeTranslatedText = "TAG"
                    End If
                End If

            ' A sill counts as required unless one of these holds: the Door Sill answer is empty
            ' or "No Sill"; the sash material is "Fiberglass" or contains "Steel"; the model is
            ' the one listed name; or an outswing radius-head unit in two series has no grille
            ' with GAI 20. A door without a required sill ends as "n/a".
            Case "Exterior Swinging Door", "Commercial Swinging Door"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    Dim requiresSill As Boolean = True
                    If doorSill = "No Sill" Or doorSill = "" Then
                        requiresSill = False
                    End If
                    'exceptions
                    If sashConstruction = "Fiberglass" _
                        Or sashConstruction.Contains("Steel") Then
                        requiresSill = False
                    End If
                    If model = "Craftsman" Then
                        requiresSill = False
                    End If

                    Dim hasGrille As Boolean = False
                    If window.Grilleapp IsNot Nothing Then
                        ' hasGrille is true only when the grille application's GAI equals 20; any
                        ' other value, or no grille application, leaves it false.
                        If window.Grilleapp.GAI = 20 Then
                            hasGrille = True
                        End If
                    End If

                    If operation = "Outswing" _
                        And (baseSeries = "Heritage Series" _
                             Or baseSeries = "Classic Series") _
                        And isRadiusHead _
                        And Not hasGrille Then
                        requiresSill = False
                    End If

                    'adjusted to support door systems.
                    Dim IsStileAndRail As Boolean = False
                    ' A product type whose name contains "StileAndRail" counts as stile-and-rail
                    ' when the unit has no glass at all, which also sets woodPanelOnly. It also
                    ' counts when at least one Wood Panel subunit exists. A glazed unit without
                    ' wood panels stays false.
                    If window.ProductType.ToString.Contains("StileAndRail") Then
                        Dim woodPanelList As WindowList = New WindowList
                        Dim woodPanel As WeltaRia.Window
                        For Each woodPanel In CommonConstants.FindSubUnits(window, "Wood Panel")
                            woodPanelList.Add(woodPanel)
                        Next

                        If window.glass.Count = 0 Then
                            'this is just one wood panel in the unit
                            IsStileAndRail = True
                            'accounts for upper wood panel in a door system
                            woodPanelOnly = "Yes"
                        ElseIf woodPanelList.Count > 0 Then
                            'if more than one wood panel within a door system
                            IsStileAndRail = True
                        End If
                    End If

                    Dim stileList As WindowList = New WindowList
                    Dim lite As WeltaRia.Window
                    ' Both the left and the right stile subunits are collected, so the width rule
                    ' below must hold on every stile.
                    For Each lite In CommonConstants.FindSubUnits(window, "Left Stile")
                        stileList.Add(lite)
                    Next
                    For Each lite In CommonConstants.FindSubUnits(window, "Right Stile")
                        stileList.Add(lite)
                    Next

                    'STILE WIDTH
                    Dim stileWidth As Boolean = False
                    ' True when stiles exist and every stile with an answered Stile Width shows
                    ' exactly 3" or 5", or contains (3") or (5"). A stile without that dimension
                    ' or answer does not clear the flag. Example: stiles showing 3" and 4" make it
                    ' false, and no stiles at all leave it false.
                    If stileList.Count > 0 Then
                        stileWidth = True
                        Dim siteQuestion As AWindow
                        For Each siteQuestion In stileList
                            Dim stileWidthDimension As Dimension = siteQuestion.Dimensions("Stile Width")
                            If Not stileWidthDimension Is Nothing AndAlso Not stileWidthDimension.CurrentAnswer Is Nothing Then
                                Dim questionValue As String = stileWidthDimension.CurrentAnswer.DisplayName
                                If questionValue = "3""" _
                                    Or questionValue.Contains("(3"")") _
                                    Or questionValue = "5""" _
                                    Or questionValue.Contains("(5"")") Then
                                Else
                                    stileWidth = False
                                End If
                            End If
                        Next
                    End If


                    ' Series outside the three tested groups fall through with "Start". A door
                    ' without a required sill is "n/a".
                    If requiresSill Then
                        If baseSeries = "Ultra Series" _
                            Or baseSeries = "Heritage Series" _
                            Or baseSeries = "Classic Series" Then
                            ' A 2 1/4" panel selects one code family for two series, and the third
                            ' series in the group is "n/a" at that thickness. Any other thickness,
                            ' including no answer, uses the second family.
                            If panelThickness = "2 1/4""" Then
                                If baseSeries = "Ultra Series" Then
                                    If operation = "Inswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "UEB"
                                        Else
                                            GlassTypeTranslatedText = "UEA"
                                        End If

                                    ElseIf operation = "Outswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "UED"
                                        Else
                                            GlassTypeTranslatedText = "UEC"
                                        End If
                                    End If
                                ElseIf baseSeries = "Heritage Series" Then
                                    If operation = "Inswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "TEB"
                                        Else
                                            GlassTypeTranslatedText = "TEA"
                                        End If

                                    ElseIf operation = "Outswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "TED"
                                        Else
                                            GlassTypeTranslatedText = "TEC"
                                        End If

                                    End If
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            Else
                                If baseSeries = "Ultra Series" Then
                                    If operation = "Inswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "UTD"
                                        Else
                                            GlassTypeTranslatedText = "UTE"
                                        End If

                                    ElseIf operation = "Outswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "UTS"
                                        Else
                                            GlassTypeTranslatedText = "UTR"
                                        End If
                                    End If
                                ElseIf baseSeries = "Heritage Series" _
                                        Or baseSeries = "Classic Series" Then
                                    If operation = "Inswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "TPM"
                                        Else
                                            GlassTypeTranslatedText = "TPL"
                                        End If

                                    ElseIf operation = "Outswing" Then
                                        If Not IsStileAndRail Then
                                            GlassTypeTranslatedText = "TMM"
                                        Else
                                            GlassTypeTranslatedText = "TML"
                                        End If
                                    End If
                                End If

                                ' Only stile-and-rail units with a Wood sash material and double
                                ' glazing get a rail width. They get 7/8" by default, or 5/8"
                                ' unless one of these holds: the panel is Full Lite, the grille is
                                ' Performance Divided Lites or Grids In Airspace, the sash
                                ' construction contains Fixed, or a 1 Lite Over 1 Lite panel has
                                ' no sash construction answer.
                                If IsStileAndRail And sashConstruction = "Wood" And glassTranslation = "Double Glazed" Then
                                    stileRailInfo = "7/8"""

                                    If Not panelStyle = "Full Lite" _
                                        And Not grilleStyles = "Performance Divided Lites" _
                                        And Not grilleStyles = "Grids In Airspace" _
                                        And Not sashProfile.Contains("Fixed") _
                                        And Not (panelStyle = "1 Lite Over 1 Lite" And sashProfile = "") Then
                                        stileRailInfo = "5/8"""
                                    End If
                                End If
                            End If
                        ElseIf baseSeries = "VistaLuxe Collection" Then
                            If isVistaLuxeWoodCore Then
                                GlassTypeTranslatedText = "n/a"
                            Else

                                ' A "Fixed - Direct Set" sidelite rules the door out before the
                                ' complementary-products test is reached.
                                If sideLightOperation = "Fixed - Direct Set" Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf isComplementaryProducts Then
                                    ' Complementary products: inswing doors need a Flush frame and
                                    ' outswing doors an Accent 2.0 frame. Other frame styles or
                                    ' thicknesses keep "Start".
                                    If operation = "Inswing" Then
                                        If frameVsProfile = "Flush" Then
                                            If panelThickness = "2 1/4""" Then
                                                If Not IsStileAndRail Then
                                                    GlassTypeTranslatedText = "VKB"
                                                Else
                                                    GlassTypeTranslatedText = "VKF"
                                                End If
                                            ElseIf panelThickness = "1 3/4""" Then
                                                If Not IsStileAndRail Then
                                                    GlassTypeTranslatedText = "VKA"
                                                Else
                                                    GlassTypeTranslatedText = "VKE"
                                                End If
                                            End If
                                        End If
                                    ElseIf operation = "Outswing" Then
                                        If frameVsProfile = "Accent 2.0" Then

                                            If panelThickness = "2 1/4""" Then
                                                If Not IsStileAndRail Then
                                                    GlassTypeTranslatedText = "VKD"
                                                Else
                                                    GlassTypeTranslatedText = "VKH"
                                                End If
                                            ElseIf panelThickness = "1 3/4""" Then
                                                If Not IsStileAndRail Then
                                                    GlassTypeTranslatedText = "VKC"
                                                Else
                                                    GlassTypeTranslatedText = "VKG"
                                                End If
                                            End If


                                        End If

                                    End If
                                Else

                                    ' Outside complementary products, the thickness test uses 2
                                    ' 1/8" instead of 2 1/4". A false stileWidth makes the door
                                    ' "n/a" whichever way it swings.
                                    If operation = "Inswing" Then
                                        If stileWidth Then
                                            If frameVsProfile = "Universal for Accent/Flush" _
                                                Or frameVsProfile = "Flush" Then
                                                If panelThickness = "2 1/8""" Then
                                                    GlassTypeTranslatedText = "VEB"
                                                ElseIf panelThickness = "1 3/4""" Then
                                                    GlassTypeTranslatedText = "VEA"
                                                End If
                                            ElseIf frameVsProfile = "Accent Plus" _
                                                Or frameVsProfile = "Accent 2.0" Then
                                                If panelThickness = "2 1/8""" Then
                                                    GlassTypeTranslatedText = "VEC"
                                                ElseIf panelThickness = "1 3/4""" Then
                                                    GlassTypeTranslatedText = "VED"
                                                End If
                                            End If
                                        Else

                                            GlassTypeTranslatedText = "n/a"
                                        End If

                                    ElseIf operation = "Outswing" Then
                                        If stileWidth Then
                                            If frameVsProfile = "Accent" Then
                                                If panelThickness = "1 3/4""" Then
                                                    GlassTypeTranslatedText = "n/a"
                                                End If
                                            ElseIf frameVsProfile = "Flush" Then
                                                If panelThickness = "2 1/8""" Then
                                                    GlassTypeTranslatedText = "VFB"
                                                End If
                                            ElseIf frameVsProfile = "Accent Plus" _
                                                Or frameVsProfile = "Accent 2.0" Then
                                                If panelThickness = "2 1/8""" Then
                                                    GlassTypeTranslatedText = "VFC"
                                                ElseIf panelThickness = "1 3/4""" Then
                                                    GlassTypeTranslatedText = "n/a"
                                                End If
                                            End If
                                        Else

                                            GlassTypeTranslatedText = "n/a" 'Translated to be not available
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf baseSeries = "Vivante Windows and Doors" Then
                            ' For this series, only the stile-and-rail state chooses between the
                            ' two codes. Swing direction and thickness are not tested.
                            If Not IsStileAndRail Then
                                GlassTypeTranslatedText = "ARE"
                            Else
                                GlassTypeTranslatedText = "ARF"
                            End If
                        End If
                    Else
                        GlassTypeTranslatedText = "n/a"
                    End If
                End If
            ' Only outswing units are coded here. Stile-and-rail units are "n/a", and inswing
            ' units keep "Start". There is no Door Sill test, only the model exception, which
            ' skips coding and leaves "Start".
            Case "Folding Door"
                Dim requiresSill As Boolean = True
                If model = "Craftsman" Then
                    requiresSill = False
                End If
                'adjusted to support door systems.
                Dim IsStileAndRail As Boolean = False
                If window.ProductType.ToString.Contains("StileAndRail") Then
                    Dim woodPanelList As WindowList = New WindowList
                    Dim woodPanel As WeltaRia.Window
                    For Each woodPanel In CommonConstants.FindSubUnits(window, "Wood Panel")
                        woodPanelList.Add(woodPanel)
                    Next

                    If window.glass.Count = 0 Then
                        'this is just one wood panel in the unit
                        IsStileAndRail = True
                        'accounts for upper wood panel in a door system
                        woodPanelOnly = "Yes"
                    ElseIf woodPanelList.Count > 0 Then
                        'if more than one wood panel within a door system
                        IsStileAndRail = True
                    End If
                End If

                If requiresSill Then
                    If panelThickness = "2 1/4""" Then
                        If baseSeries = "Ultra Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "UCB"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "Heritage Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "TBB"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "VistaLuxe Collection" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "VBB"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        End If
                    Else
                        If baseSeries = "Ultra Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "UCA"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "Heritage Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "TBA"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            End If


                        ElseIf baseSeries = "VistaLuxe Collection" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "VBA"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        End If
                    End If
                End If
            Case "Folding Window"
                ' The same structure as Folding Door, with its own codes for each series and panel
                ' thickness.
                Dim requiresSill As Boolean = True
                If model = "Craftsman" Then
                    requiresSill = False
                End If
                'adjusted to support door systems.
                Dim IsStileAndRail As Boolean = False
                If window.ProductType.ToString.Contains("StileAndRail") Then
                    Dim woodPanelList As WindowList = New WindowList
                    Dim woodPanel As WeltaRia.Window
                    For Each woodPanel In CommonConstants.FindSubUnits(window, "Wood Panel")
                        woodPanelList.Add(woodPanel)
                    Next

                    If window.glass.Count = 0 Then
                        'this is just one wood panel in the unit
                        IsStileAndRail = True
                        'accounts for upper wood panel in a door system
                        woodPanelOnly = "Yes"
                    ElseIf woodPanelList.Count > 0 Then
                        'if more than one wood panel within a door system
                        IsStileAndRail = True
                    End If
                End If

                If requiresSill Then
                    If panelThickness = "2 1/4""" Then
                        If baseSeries = "Ultra Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "UCD"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            End If
                        ElseIf baseSeries = "Heritage Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "TBD"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "VistaLuxe Collection" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "VBD"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        End If
                    Else
                        If baseSeries = "Ultra Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "UCC"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "Heritage Series" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "TBC"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If
                        ElseIf baseSeries = "VistaLuxe Collection" Then
                            If operation = "Outswing" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "VBC"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If


                            End If

                        End If
                    End If
                End If
            ' Vinyl units are "n/a". Wood units branch on the Frame Type opening first and then on
            ' the swing direction.
            Case "Swinging Door Transom"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If personOpening = "Sash Set" Then
                        If operation = "Inswing" Then
                            If baseSeries = "Ultra Series" Then
                                ' An inswing-door model with 2 1/4" panels is "n/a". For other
                                ' models, an "Extruded" sash material or a radius head selects URD
                                ' instead of UDH.
                                If model.Contains("Inswing Door") Then
                                    If panelThickness = "2 1/4""" Then
                                        GlassTypeTranslatedText = "n/a"
                                    Else
                                        GlassTypeTranslatedText = "UID"
                                    End If
                                ElseIf sashConstruction = "Extruded" _
                                        Or isRadiusHead Then
                                    GlassTypeTranslatedText = "URD"
                                Else
                                    GlassTypeTranslatedText = "UDH"
                                End If
                            ElseIf baseSeries = "Heritage Series" _
                             Or baseSeries = "Classic Series" Then


                                ' Both series use TDQ without a radius head. With a radius head
                                ' each series has its own code.
                                If isRadiusHead Then
                                    If baseSeries = "Heritage Series" Then
                                        GlassTypeTranslatedText = "TFA"
                                    ElseIf baseSeries = "Classic Series" Then
                                        GlassTypeTranslatedText = "TDW"
                                    End If
                                Else
                                    GlassTypeTranslatedText = "TDQ"
                                End If

                            ElseIf baseSeries = "VistaLuxe Collection" Then

                                If isVistaLuxeWoodCore Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf isComplementaryProducts Then
                                    If frameVsProfile = "Flush" Then

                                        If panelThickness = "2 1/4""" Then
                                            GlassTypeTranslatedText = "VTB"
                                        ElseIf panelThickness = "1 3/4""" Then
                                            GlassTypeTranslatedText = "VTA"
                                        End If
                                    End If
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If

                            End If
                        ElseIf operation = "Outswing" Then
                            If baseSeries = "Ultra Series" Then

                                If isRadiusHead Then


                                    ' Panel style text is tested in the order Regular, Wide, then
                                    ' 6". A radius head accepts only Regular, and any other style
                                    ' keeps "Start".
                                    If panelStyle.Contains("Regular") Then
                                        GlassTypeTranslatedText = "URM"
                                    End If
                                Else
                                    If panelStyle.Contains("Regular") Then
                                        GlassTypeTranslatedText = "UMS"
                                    ElseIf panelStyle.Contains("Wide") Then
                                        GlassTypeTranslatedText = "UMT"
                                    ElseIf panelStyle.Contains("6""") Then
                                        GlassTypeTranslatedText = "UMQ"
                                    End If
                                End If

                            ElseIf baseSeries = "Heritage Series" _
                                Or baseSeries = "Classic Series" Then
                                GlassTypeTranslatedText = "TMD"

                            ElseIf baseSeries = "VistaLuxe Collection" Then

                                If isVistaLuxeWoodCore Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf isComplementaryProducts Then
                                    If frameVsProfile = "Accent 2.0" Then

                                        If panelThickness = "2 1/4""" Then
                                            GlassTypeTranslatedText = "VTF"
                                        ElseIf panelThickness = "1 3/4""" Then
                                            GlassTypeTranslatedText = "VTD"
                                        End If
                                    End If
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            End If
                        End If
                    ElseIf personOpening = "Direct Set" Then
                        ' For Direct Set the first series is tested before the swing direction, so
                        ' its frame-style codes apply to inswing and outswing alike. The other
                        ' series use the swing direction.
                        If baseSeries = "VistaLuxe Collection" Then
                            If isVistaLuxeWoodCore Then
                                If frameVsProfile = "Flush" Then
                                    GlassTypeTranslatedText = "VGA"
                                ElseIf frameVsProfile = "Accent Match Casement/Awning" Or frameVsProfile = "Accent Match Door" Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                                    GlassTypeTranslatedText = "VGC"
                                End If
                            Else
                                If frameVsProfile = "Flush" Then
                                    GlassTypeTranslatedText = "VDA"
                                ElseIf frameVsProfile = "Accent Match Casement/Awning" Or frameVsProfile = "Accent Match Door" Then
                                    GlassTypeTranslatedText = "n/a"
                                ElseIf frameVsProfile = "Accent Plus" Or frameVsProfile = "Accent 2.0" Then
                                    GlassTypeTranslatedText = "VDC"
                                End If
                            End If
                        ElseIf operation = "Inswing" Then
                            If baseSeries = "Ultra Series" Then
                                GlassTypeTranslatedText = "UDH"
                            ElseIf baseSeries = "Heritage Series" _
                                Or baseSeries = "Classic Series" Then
                                GlassTypeTranslatedText = "TDM"
                            End If
                        ElseIf operation = "Outswing" Then
                            If baseSeries = "Ultra Series" Then
                                GlassTypeTranslatedText = "UDS"
                            ElseIf baseSeries = "Heritage Series" _
                                Or baseSeries = "Classic Series" Then
                                GlassTypeTranslatedText = "TCD"
                            End If
                        End If
                    ElseIf (personOpening.Contains("OGEE") Or personOpening.Contains("Beveled")) _
                        AndAlso operation = "Outswing" _
                        AndAlso baseSeries = "Ultra Series" Then
                        GlassTypeTranslatedText = "UOD"
                    End If
                End If
            Case "Sliding Door"
                If isVinyl Then
                    If baseSeries = "Latitude Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Windquest Series" Then
                        GlassTypeTranslatedText = "n/a"
                    ElseIf baseSeries = "Teutonic Series" Then
                        ' This vinyl series gets a code and is searched under a different series
                        ' name in attrOutputSearch. baseSeries, which drives the description, is
                        ' not changed.
                        GlassTypeTranslatedText = "FGV"
                        seriesName = "Forgent Series"
                    End If
                Else
                    Dim hasNarrowPanel As Boolean = False
                    ' An overlap stile-and-rail product with any panel narrower than 24 is "n/a".
                    ' Example: panels 30 and 22 wide set hasNarrowPanel.
                    If CSSharedFunctions.IsStileAndRailOverlapProduct(window) Then
                        For Each panel As AWindow In window.SubUnits.GetByType(SubUnitTypes.Panel)
                            If panel.Width < 24 Then
                                hasNarrowPanel = True
                            End If
                        Next
                    End If
                    Dim IsStileAndRail As Boolean = False
                    If window.ProductType.ToString.Contains("StileAndRail") Then
                        Dim woodPanelList As WindowList = New WindowList
                        Dim woodPanel As WeltaRia.Window
                        For Each woodPanel In CommonConstants.FindSubUnits(window, "Wood Panel")
                            woodPanelList.Add(woodPanel)
                        Next

                        If window.glass.Count = 0 Then
                            'this is just one wood panel in the unit
                            IsStileAndRail = True
                            'accounts for upper wood panel in a door system
                            woodPanelOnly = "Yes"
                        ElseIf woodPanelList.Count > 0 Then
                            'if more than one wood panel within a door system
                            IsStileAndRail = True
                        End If
                    End If

                    If Not hasNarrowPanel And Not IsStileAndRail Then
                        ' Only two exact models, or the one listed series, are coded from stile
                        ' widths. The other exact model listed after this block is "n/a", and any
                        ' other model keeps "Start".
                        If model = "Garden-Aire" Or model = "Complementary Forgent - Wood" Or baseSeries = "VistaLuxe Collection" Then
                            Dim stileList As WindowList = New WindowList
                            Dim lite As WeltaRia.Window
                            For Each lite In CommonConstants.FindSubUnits(window, "Left Stile")
                                stileList.Add(lite)
                            Next
                            For Each lite In CommonConstants.FindSubUnits(window, "Right Stile")
                                stileList.Add(lite)
                            Next

                            Dim allRegularStiles As Boolean = False
                            Dim allWideStiles As Boolean = False
                            If stileList.Count > 0 Then
                                For Each stile As AWindow In stileList
                                    Dim stileWidthDimension As Dimension = stile.Dimensions("Stile Width")
                                    If Not stileWidthDimension Is Nothing AndAlso stileWidthDimension.Visible _
                                        AndAlso Not stileWidthDimension.CurrentAnswer Is Nothing AndAlso stileWidthDimension.CurrentAnswer.Visible Then
                                        ' Both flags start as True only when the first stile in
                                        ' the list has a visible, answered width. Each such stile
                                        ' then clears the flag whose word its display name lacks.
                                        ' Example: a left stile showing Regular and a right stile
                                        ' showing Wide clear both, so the code stays "Start".
                                        If stile Is stileList(0) Then
                                            allRegularStiles = True
                                            allWideStiles = True
                                        End If
                                        Dim stileWidthValue As String = stileWidthDimension.CurrentAnswer.DisplayName
                                        If Not stileWidthValue.Contains("Regular") Then
                                            allRegularStiles = False
                                        End If
                                        If Not stileWidthValue.Contains("Wide") Then
                                            allWideStiles = False
                                        End If
                                    End If
                                Next
                            End If

                            ' A 2 1/4" panel selects one code family. Any other thickness uses the
                            ' second. When neither width flag is set, no code is assigned.
                            If panelThickness = "2 1/4""" Then
                                If baseSeries = "Ultra Series" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "UTO"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "UTH"
                                    End If
                                ElseIf baseSeries = "Heritage Series" _
                                    Or baseSeries = "Classic Series" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "TGN"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "TGX"
                                    End If
                                ElseIf baseSeries = "VistaLuxe Collection" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "VHD"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "VHC"
                                    End If
                                End If
                            Else
                                If baseSeries = "Ultra Series" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "UTN"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "UTG"
                                    End If
                                ElseIf baseSeries = "Heritage Series" _
                                    Or baseSeries = "Classic Series" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "TGM"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "TGW"
                                    End If
                                ElseIf baseSeries = "VistaLuxe Collection" Then
                                    If allRegularStiles Then
                                        GlassTypeTranslatedText = "VHB"
                                    ElseIf allWideStiles Then
                                        GlassTypeTranslatedText = "VHA"
                                    End If
                                End If
                            End If
                        ElseIf model = "Viewport" Then
                            GlassTypeTranslatedText = "n/a"
                        End If
                    Else
                        GlassTypeTranslatedText = "n/a"
                    End If
                End If
            ' Sash Set units outside the first series are "n/a". Direct Set units get one of two
            ' codes: the second covers every series other than the first. Any other opening keeps
            ' "Start".
            Case "Sliding Door Transom"
                If isVinyl Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    If personOpening = "Sash Set" Then
                        If baseSeries = "Ultra Series" Then
                            If isRadiusHead Then
                                If panelStyle.Contains("Regular") Then
                                    GlassTypeTranslatedText = "USP"
                                End If
                            Else
                                ' A non-radius head with an "Extruded" sash material is coded by
                                ' panel style, tested as Regular, Wide, then 6". Other sash
                                ' materials accept only Regular.
                                If sashConstruction = "Extruded" Then
                                    If panelStyle.Contains("Regular") Then
                                        GlassTypeTranslatedText = "UMS"
                                    ElseIf panelStyle.Contains("Wide") Then
                                        GlassTypeTranslatedText = "UMT"
                                    ElseIf panelStyle.Contains("6""") Then
                                        GlassTypeTranslatedText = "UMQ"
                                    End If
                                Else
                                    If panelStyle.Contains("Regular") Then
                                        GlassTypeTranslatedText = "USP"
                                    End If
                                End If
                            End If
                        Else
                            'HIDE UNITS NOT AVAILABLE
                            GlassTypeTranslatedText = "n/a"
                        End If
                    ElseIf personOpening = "Direct Set" Then
                        If baseSeries = "Ultra Series" Then
                            GlassTypeTranslatedText = "UDS"
                        Else
                            GlassTypeTranslatedText = "TCD"
                        End If
                    End If
                End If
            Case "Multi Slide Door"
                ' Stile-and-rail is worked out here, but only the first series uses it, making
                ' those units "n/a". The second series ignores it.
                Dim IsStileAndRail As Boolean = False
                If window.ProductType.ToString.Contains("StileAndRail") Then
                    Dim woodPanelList As WindowList = New WindowList
                    Dim woodPanel As WeltaRia.Window
                    For Each woodPanel In CommonConstants.FindSubUnits(window, "Wood Panel")
                        woodPanelList.Add(woodPanel)
                    Next


                    If window.glass.Count = 0 Then
                        'this is just one wood panel in the unit
                        IsStileAndRail = True
                        'accounts for upper wood panel in a door system
                        woodPanelOnly = "Yes"
                    ElseIf woodPanelList.Count > 0 Then
                        'if more than one wood panel within a door system
                        IsStileAndRail = True
                    End If
                End If
                If baseSeries = "Ultra Series" Then
                    ' For the first series, only the "Bronze w/ Thermal Break" sill is rated. The
                    ' sash material ("Wood" or other) and the panel thickness then pick one of
                    ' four codes.
                    If baseFrameSill = "Bronze w/ Thermal Break" Then
                        If panelThickness = "2 1/4""" Then

                            If sashConstruction = "Wood" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "ULV"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            Else
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "ULT"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            End If

                        Else

                            If sashConstruction = "Wood" Then
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "ULR"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            Else
                                If Not IsStileAndRail Then
                                    GlassTypeTranslatedText = "ULP"
                                Else
                                    GlassTypeTranslatedText = "n/a"
                                End If
                            End If


                        End If
                    Else
                        GlassTypeTranslatedText = "n/a"
                    End If
                ElseIf baseSeries = "VistaLuxe Collection" Then
                    If baseFrameSill = "Bronze w/ Thermal Break" Then
                        If panelThickness = "2 1/4""" Then
                            GlassTypeTranslatedText = "VMD"
                        Else
                            GlassTypeTranslatedText = "VMC"
                        End If
                    Else
                        If panelThickness = "2 1/4""" Then
                            GlassTypeTranslatedText = "VMB"
                        Else
                            GlassTypeTranslatedText = "VMA"
                        End If
                    End If
                End If
            ' Both tested series are "n/a", and any other series keeps "Start".
            Case "Pivot Door"
                If baseSeries = "Ultra Series" Then
                    GlassTypeTranslatedText = "n/a"
                ElseIf baseSeries = "VistaLuxe Collection" Then
                    GlassTypeTranslatedText = "n/a"
                End If

            Case "Lift and Slide Door"

                ' Lift-and-slide doors are coded for two series. Others keep "Start".
                If baseSeries = "Ultra Series" Then
                    GlassTypeTranslatedText = "UFF"

                ElseIf baseSeries = "Vivante Windows and Doors" Then
                    GlassTypeTranslatedText = "ARG"

                End If
            Case "Sash Kits"
                ' All three series groups share one code for Traditional models. Magnum models are
                ' "n/a", and other models keep "Start".
                If baseSeries = "Ultra Series" _
                        Or baseSeries = "Heritage Series" _
                        Or baseSeries = "Classic Series" Then
                    If model.Contains("Traditional") Then
                        GlassTypeTranslatedText = "TDG"
                    ElseIf model.Contains("Magnum") Then
                        GlassTypeTranslatedText = "n/a"
                    End If
                End If

            Case "Pocket Window"
                If baseSeries = "Ultra Series" Then
                    GlassTypeTranslatedText = "UPD"
                End If

            Case "Fixed"
                If baseSeries = "Teutonic Series" Then
                    GlassTypeTranslatedText = "n/a"

                End If

            Case "Tilt-Slide Door"
                If baseSeries = "Teutonic Series" Then
                    GlassTypeTranslatedText = "n/a"
                End If
            ' Both outcomes are "n/a", so these trees are never rated, whatever the series.
            Case "Swinging Door", "Entrance Door"
                If baseSeries = "Teutonic Series" Then
                    GlassTypeTranslatedText = "n/a"
                Else
                    GlassTypeTranslatedText = "n/a"
                End If
            ' Any tree name with no Case of its own, including one produced by the remaps above,
            ' is not rated.
            Case Else
                GlassTypeTranslatedText = "n/a"
        End Select

        'Copper finish selections are not rated
        Dim copperFinishTypeSelected As Boolean = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Species-Finish-Color", "Exterior Finish Type", True, "").Contains("Copper")
        ' Copper in any of the three exterior finish answers (finish type, sash finish, frame
        ' finish) makes the unit "n/a".
        copperFinishTypeSelected = copperFinishTypeSelected Or CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Species-Finish-Color", "Exterior Sash Finish", True, "").Contains("Copper")
        If (copperFinishTypeSelected Or CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Species-Finish-Color", "Exterior Frame Finish", True, "").Contains("Copper")) Then
            GlassTypeTranslatedText = "n/a"
        End If

        ' These overrides run after the Select, so corner sections, mitered corners, boxed corner
        ' posts, custom panel styles and other shapes end as "n/a", whatever code the Select
        ' chose.
        If CSSharedFunctions.CC_IsCornerSection(window) Then
            GlassTypeTranslatedText = "n/a"
        End If

        If CSSharedFunctions.CC_IsMiteredCorner(window) _
            Or CSSharedFunctions.CC_IsBoxedCornerPost(window) Then
            GlassTypeTranslatedText = "n/a"
        End If

        If panelStyle.Contains("Custom") Then
            GlassTypeTranslatedText = "n/a"
        End If
        If CSSharedFunctions.CC_IsOtherShape(window) Then
            GlassTypeTranslatedText = "n/a"
        End If

        ' Example: series S, code UTC, no package and a glazed unit give "S,UTC,," here.
        ' attrLocateSearch, built next, always has an empty first field because cladProfile was
        ' cleared.
        attrOutputSearch = seriesName & "," & GlassTypeTranslatedText & "," & unitPackageTranslation & "," & woodPanelOnly
        'build the attribute search on to be used for the loop to track down the best match. 
        attrLocateSearch = cladProfile & "," & sashConstruction & "," & runningTranslation & "," & stormTranslation

        ' This code needs to be defined to create the initial arraylist which is used to hold the arraylist when there are multiple glass types in a unit 
        alAttrSearchInput = New ArrayList

        ' These start from the unit-level translations. The loop resets them at the start of each
        ' glass subunit, because the no-grille and bar rules overwrite them for one subunit only.
        Dim glassInternalSpacers As String = internalSpacersTranslation
        Dim glassGrilleStyle As String = grilleStyleTranslation
        Dim glassSpacer As String = spacerTranslation
        Dim glassBarSize1 As String = barSizeTranslate1
        Dim glassBarSize2 As String = barSizeTranslate2
        Dim glassStileRailInfo As String = stileRailInfo

        If glassSubUnitList.Count > 0 Then
            Dim glassIndex As Integer
            ' The loop goes by index, not For Each, because index 0 and index 1 get different
            ' descriptions in the insulated P1/P2 split. A Nothing entry is skipped and adds no
            ' search string.
            For glassIndex = 0 To glassSubUnitList.Count - 1
                If Not glassSubUnitList(glassIndex) Is Nothing Then
                    glassInternalSpacers = internalSpacersTranslation
                    glassGrilleStyle = grilleStyleTranslation
                    glassSpacer = spacerTranslation
                    glassBarSize1 = barSizeTranslate1
                    glassBarSize2 = barSizeTranslate2

                    ' The glass type is read from the subunit, not from the unit, so each pane can
                    ' search a different type.
                    glassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(glassSubUnitList(glassIndex), "Glass", "Glass Type", True, "")
                    glassTypeTranslation = glassType
                    ' Laminated types ending in "-TE" are searched under their plain name.
                    ' Example: "Lami20-TE" becomes "Lami20", which the Select below turns into
                    ' Translate - Lami20 or 1/4" Laminated.
                    If glassTypeTranslation.StartsWith("Lami") And glassTypeTranslation.EndsWith("-TE") Then
                        glassTypeTranslation = Replace(glassTypeTranslation, "-TE", "")
                    End If
                    ' glassTypeBase keeps the Lami name from before grouping. The single-glazed
                    ' and Super Spacer tests need that exact name.
                    Dim glassTypeBase As String = glassTypeTranslation
                    ' Several Lami numbers share one table row, so they are collapsed into one
                    ' Translate group name. Names that are not listed pass through unchanged.
                    ' Example: "Lami24" becomes Translate - Lami21 - 27.
                    Select Case glassTypeTranslation
                        Case "Lami10", "Lami17", "Lami19"
                            glassTypeTranslation = "Translate - Lami10 or Lami17 or Lami19"
                        Case "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami26", "Lami27"
                            glassTypeTranslation = "Translate - Lami21 - 27"
                        Case "Lami20"
                            glassTypeTranslation = "Translate - Lami20 or 1/4"" Laminated"
                        Case "1/4"" Laminated"
                            glassTypeTranslation = "Translate - Lami20 or 1/4"" Laminated"
                            ' For one vinyl series, a 1/4" Laminated answer is searched under a
                            ' different Lami name, unless the unit is single glazed.
                            If baseSeries = "Forgent Series" And Not glassTranslation = "Single Glazed" Then
                                glassTypeTranslation = "Lami83"
                            End If
                        Case "Lami37", "Lami46"
                            glassTypeTranslation = "Translate - Lami37 or Lami46"
                        Case "Lami38", "Lami48"
                            glassTypeTranslation = "Translate - Lami38 or Lami48"
                        Case "Lami11", "Lami12", "Lami13", "Lami14", "Lami18"
                            glassTypeTranslation = "Translate - Lami11 - 14 or Lami18"
                        Case "Lami28", "Lami42"
                            glassTypeTranslation = "Translate - Lami28 or Lami42"
                        Case "Lami34", "Lami44", "Lami58"
                            glassTypeTranslation = "Translate - Lami34 or Lami44 or Lami58"
                        Case "Lami35", "Lami45"
                            glassTypeTranslation = "Translate - Lami35 or Lami45"
                        Case "Lami53", "Lami54"
                            glassTypeTranslation = "Translate - Lami53 or Lami54"
                        Case "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami71"
                            glassTypeTranslation = "Translate - Lami60 - 65 or Lami71"
                        Case "Lami66", "Lami69"
                            glassTypeTranslation = "Translate - Lami66 or Lami69"
                        Case "Lami67", "Lami70"
                            glassTypeTranslation = "Translate - Lami67 or Lami70"
                    End Select
                    ' glassTypeFallback is copied before the single-glazed rename. If the
                    ' single-glazed probe below finds no row, the key falls back to this grouped
                    ' name.
                    Dim glassTypeFallback As String = glassTypeTranslation
                    If glassTranslation = "Single Glazed" And glassTypeBase.Contains("Lami") Then
                        glassTypeTranslation = "Translate - Single Glazed Lami"
                    End If

                    glassTint = CSSharedFunctions.GetQuestionCurrentBackEndValue(glassSubUnitList(glassIndex), "Glass", "Laminate Color / Glass Tint", True, "")
                    glassTintTranslation = glassTint
                    ' Tints are searched by color name. "White Hue Obscure" becomes "White", and a
                    ' tint such as "Bronze Tint" becomes "Bronze" once the word and the
                    ' surrounding spaces are removed.
                    If glassTintTranslation = "White Hue Obscure" Then
                        glassTintTranslation = "White"
                    ElseIf glassTintTranslation.Contains("Tint") Then
                        glassTintTranslation = Trim(Replace(glassTintTranslation, "Tint", ""))
                    End If
                    ' Any tint other than "Clear" or empty is appended to both the primary and the
                    ' fallback type. Example: Lami24 with "Bronze Tint" gives Translate - Lami21 -
                    ' 27 Bronze.
                    If Not glassTint = "Clear" And Not glassTint = "" Then
                        glassTypeTranslation = glassTypeTranslation & " " & glassTintTranslation
                        glassTypeFallback = glassTypeFallback & " " & glassTintTranslation
                    End If

                    Dim glassDescription As String = glass
                    ' For an insulated P1/P2 glass answer, subunit 0 keeps only the P1 part, with
                    ' "surf#" spelled out as "surface #". Subunit 1 is described simply as
                    ' "Insulated". Any later subunit keeps the full text.
                    If glass.EndsWith("/ Insulated P2") Or glass.EndsWith("/Insul P2") Or glass.EndsWith("/Insulated P2") Then
                        If glassIndex = 0 Then
                            glassDescription = glassDescription.Replace(" P1/ Insulated P2", "")
                            glassDescription = glassDescription.Replace(" P1/Insulated P2", "")
                            glassDescription = glassDescription.Replace(" P1/Insul P2", "")
                            glassDescription = glassDescription.Replace("surf#", "surface #")
                            glassDescription = glassDescription.Replace("surf #", "surface #")
                        ElseIf glassIndex = 1 Then
                            glassDescription = "Insulated"
                        End If
                    End If
                    ' Double-glazed low-E descriptions gain a coated-surface number unless they
                    ' already name a surface or contain "Therma Plus". Surface 2 is the default.
                    If glassTranslation = "Double Glazed" And (glassDescription.Contains("H-K LoE") Or glassDescription.Contains("Low-E")) And Not (glassDescription.Contains("Therma Plus") Or glassDescription.Contains("surface")) Then
                        Dim surfaceNumber As String = "2"
                        If glassDescription = "Solar Gain Low-E" Then
                            surfaceNumber = "3"
                        End If
                        ' Tinted glass moves the coating to surface 3. Example: "Low-E" on a glass
                        ' type containing Grey becomes "Low-E surface #3".
                        If glassType.Contains("Bronze") Or glassType.Contains("Grey") Or glassType.Contains("Green") Or glassType.Contains("Graylite") Or Not (glassTintTranslation = "Clear" Or glassTintTranslation = "") Then
                            surfaceNumber = "3"
                        End If
                        glassDescription = glassDescription & " surface #" & surfaceNumber
                    End If

                    Dim singleGlazedLowE As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(glassSubUnitList(glassIndex), "Glass", "Single Glazed Low-E Coating", True, "")
                    Dim glassDescriptionFallback As String = glassDescription
                    ' For single-glazed laminated glass, a Low-E coating answer other than empty
                    ' or "None" replaces the whole description. The surface rule is the same as
                    ' for double glazing.
                    If glassTranslation = "Single Glazed" And glassTypeBase.Contains("Lami") And Not (singleGlazedLowE = "" Or singleGlazedLowE = "None") Then
                        Dim lowESurfaceNumber As String = "2"
                        If singleGlazedLowE = "Solar Gain Low-E" Then
                            lowESurfaceNumber = "3"
                        End If
                        If glassType.Contains("Bronze") Or glassType.Contains("Grey") Or glassType.Contains("Green") Or glassType.Contains("Graylite") Or Not (glassTintTranslation = "Clear" Or glassTintTranslation = "") Then
                            lowESurfaceNumber = "3"
                        End If
                        glassDescription = singleGlazedLowE & " surface #" & lowESurfaceNumber
                    End If

                    obscureGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(glassSubUnitList(glassIndex), "Glass", "Obscure / Opaque Glass", True, "")
                    obscureGlassTranslation = ""
                    ' A "None" answer leaves the translation empty. Any other non-empty answer
                    ' except "Pattern (Obscure)" is appended to both the primary and the fallback
                    ' type.
                    If obscureGlass <> "None" Then
                        obscureGlassTranslation = obscureGlass
                        If Not obscureGlassTranslation = "" And Not obscureGlassTranslation = "Pattern (Obscure)" Then
                            glassTypeTranslation = glassTypeTranslation & " " & obscureGlassTranslation
                            glassTypeFallback = glassTypeFallback & " " & obscureGlassTranslation
                        End If
                    End If

                    Dim noGrille As Boolean = False
                    ' When the subunit's first glass answers Grille Division Type with "None", the
                    ' grille fields are cleared for this subunit only. A Mill Finish or Black
                    ' spacer also goes back to stainless steel, even where the unit-level rule
                    ' chose aluminum for True Divided Lites.
                    If glassSubUnitList(glassIndex).glass.Count > 0 _
                        AndAlso Not glassSubUnitList(glassIndex).glass(0).Questions("Grille Division Type") Is Nothing _
                        AndAlso Not glassSubUnitList(glassIndex).glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing _
                        AndAlso glassSubUnitList(glassIndex).glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "None" Then
                        noGrille = True
                        glassInternalSpacers = ""
                        glassBarSize1 = ""
                        glassBarSize2 = ""
                        glassGrilleStyle = "None"
                        If spacer = "Mill Finish" Or spacer = "Black" Then
                            glassSpacer = "Translate - Stainless Steel"
                        End If
                    End If

                    Dim hasAppliedBars As Boolean = False
                    Dim hasUnappliedBars As Boolean = False
                    Dim useFirstBar As Boolean = True
                    Dim useSecondBar As Boolean = False
                    ' The applied-bar questions are inspected only when a second bar size survived
                    ' and the subunit has glass. Only visible questions whose answer is also
                    ' visible count.
                    If glassBarSize2 <> "" AndAlso glassSubUnitList(glassIndex).glass.Count > 0 Then
                        For Each appliedQuestion As Question In glassSubUnitList(glassIndex).glass(0).Questions
                            If appliedQuestion.Visible _
                                AndAlso (appliedQuestion.BackendName.StartsWith("Horizontal Applied") Or appliedQuestion.BackendName.StartsWith("Vertical Applied")) _
                                AndAlso Not appliedQuestion.CurrentAnswer Is Nothing AndAlso appliedQuestion.CurrentAnswer.Visible Then
                                If appliedQuestion.CurrentAnswerBackendName = "Yes" Then
                                    hasAppliedBars = True
                                ElseIf appliedQuestion.CurrentAnswerBackendName = "No" Then
                                    hasUnappliedBars = True
                                End If
                            End If
                        Next
                    End If
                    ' Resulting bars: no applied answers use the first bar only; only "Yes"
                    ' answers use the second bar only; a mix of "Yes" and "No" uses both. When
                    ' both are kept with equal sizes the second is dropped, and if neither is kept
                    ' the first is restored.
                    If hasAppliedBars Then
                        useSecondBar = True
                        If Not hasUnappliedBars Then
                            useFirstBar = False
                        End If
                    End If
                    If useFirstBar And useSecondBar And glassBarSize1 = glassBarSize2 Then
                        useSecondBar = False
                    End If
                    If Not useFirstBar And Not useSecondBar Then
                        useFirstBar = True
                    End If

                    ' With True Divided Lites, a bar size that does not fit the glazing becomes
                    ' NOT AVAILABLE. Single glazing accepts only 7/8", and other non-empty glazing
                    ' accepts only 1 1/8". The raw back-end sizes are compared, not the translated
                    ' buckets.
                    If grilleStyles = "True Divided Lites" And Not noGrille Then
                        If glassTranslation = "Single Glazed" Then
                            If useFirstBar And Not barSize = "7/8""" Then
                                glassBarSize1 = "NOT AVAILABLE"
                            End If
                            If useSecondBar And Not (barSize2 = "" Or barSize2 = "None" Or barSize2 = "7/8""") Then
                                glassBarSize2 = "NOT AVAILABLE"
                            End If
                        ElseIf Not glass = "" And Not glass.Contains("No Glass") Then
                            If useFirstBar And Not barSize = "1 1/8""" Then
                                glassBarSize1 = "NOT AVAILABLE"
                            End If
                            If useSecondBar And Not (barSize2 = "" Or barSize2 = "None" Or barSize2 = "1 1/8""") Then
                                glassBarSize2 = "NOT AVAILABLE"
                            End If
                        End If
                    End If

                    ' Laminated types 30 to 33 with a stainless steel spacer are searched as Super
                    ' Spacer. That also makes the low-E gas rule below choose air.
                    If glassSpacer = "Translate - Stainless Steel" Then
                        Select Case glassTypeBase
                            Case "Lami30", "Lami31", "Lami32", "Lami33"
                                glassSpacer = "Super Spacer"
                        End Select
                    End If

                    ' Gas is air for high-altitude or plain "Insulated" glass, and argon for low-E
                    ' glass unless an exception below applies. Any other glass leaves the field
                    ' empty.
                    gasTranslation = ""
                    If highAltitude = "Yes" Or glass = "Insulated" Then
                        gasTranslation = "Translate - Air"
                    ElseIf glass.Contains("H-K LoE") Or glass.Contains("Low-E") Then

                        gasTranslation = "Translate - Argon"

                        Dim Is2kWarning As Boolean = False
                        If glassGrilleStyle = "True Divided Lites" And Not noGrille Then
                            Is2kWarning = True
                        End If

                        Select Case glassSpacer
                            Case "Translate - Aluminum"
                                Is2kWarning = True
                            Case "Translate - Stainless Steel"
                                ' Example: a 90 by 90 pane, a 50 by 150 pane and a 10 by 40 pane
                                ' all switch a stainless steel spacer to air, while a 40 by 60
                                ' pane keeps argon.
                                If (glassSubUnitList(glassIndex).Width > 82 And glassSubUnitList(glassIndex).Height > 82) _
                                    Or glassSubUnitList(glassIndex).Width > 142 Or glassSubUnitList(glassIndex).Height > 142 Then
                                    Is2kWarning = True
                                End If
                                If Not (glassSubUnitList(glassIndex).Width > 12 And glassSubUnitList(glassIndex).Height > 12) Then
                                    Is2kWarning = True
                                End If

                            Case "Super Spacer"
                                Is2kWarning = True

                        End Select

                        If Is2kWarning Then
                            gasTranslation = "Translate - Air"
                        End If

                    End If

                    'Additional logic to seperate "Air/Argon"
                    Select Case gasTranslation
                        ' gasDescription is built up across subunits. Example: one pane on air and
                        ' the next on argon give "AIR/ARGON". A pane with no gas field leaves it
                        ' unchanged.
                        Case "Translate - Air"
                            Select Case gasDescription
                                Case ""
                                    gasDescription = "AIR"
                                Case "ARGON"
                                    gasDescription = "AIR/ARGON"
                            End Select
                        Case "Translate - Argon"
                            Select Case gasDescription
                                Case ""
                                    gasDescription = "ARGON"
                                Case "AIR"
                                    gasDescription = "AIR/ARGON"
                            End Select
                    End Select

                    Dim barIndex As Integer
                    ' The loop runs twice and adds a search string for each bar the selection
                    ' kept. A subunit with only one bar selected contributes a single string.
                    For barIndex = 1 To 2
                        Dim barSizeValue As String = glassBarSize1
                        If barIndex = 2 Then
                            barSizeValue = glassBarSize2
                        End If
                        ' And binds before Or, so this reads as (first pass with the first bar
                        ' kept) or (second pass with the second bar kept).
                        If barIndex = 1 And useFirstBar Or barIndex = 2 And useSecondBar Then
                            ' The suffix completes each Attr3 string after the glazing class,
                            ' glass description and glass type: gas, spacer, grille style,
                            ' internal spacers, bar size and rail width, each separated by a
                            ' comma.
                            Dim attrSuffix As String = "," & gasTranslation & "," & glassSpacer & "," & glassGrilleStyle & "," & glassInternalSpacers & "," & barSizeValue & "," & glassStileRailInfo
                            Dim inputGlass As String = glassDescription
                            Dim outputGlass As String = glassTypeTranslation
                            Dim matchFound As Boolean = False

                            '********* LOOK FOR EXCEPTIONS IN THE DATA *********************
                            If glassTranslation = "Single Glazed" Then
                                ' Exception probe for single-glazed laminated glass without a
                                ' coating. The primary single-glazed key is tried first, and on a
                                ' miss the key falls back to the pre-coating description and the
                                ' grouped type name.
                                If glassTypeBase.Contains("Lami") And glassDescription = "Single Glazed" Then
                                    If Not matchFound Then
                                        ' Single quotes in each value are doubled so the value
                                        ' stays inside its SQL string literal. The trailing %
                                        ' turns Attr3 into a prefix match, so the search string
                                        ' only has to match the start of the stored value.
                                        Dim attrStmt As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                                            "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                                            "' AND Attr3 LIKE '" & (glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix).Replace("'", "''") & "%'"
                                        Dim datatableref As DataTable = Nothing
                                        ' The probe counts as a hit only when a table comes back
                                        ' with at least one row. A hit only confirms the name; the
                                        ' row itself is fetched again in the best-match loop.
                                        FillAttributeDataset(attrStmt, datatableref)
                                        If Not datatableref Is Nothing AndAlso datatableref.Rows.Count > 0 Then
                                            matchFound = True
                                        End If
                                    End If
                                    If Not matchFound Then
                                        inputGlass = glassDescriptionFallback
                                        outputGlass = glassTypeFallback
                                    End If
                                End If
                            ElseIf glassDescription.Contains("LoE 240") Then
                                ' For LoE 240 glass, the LoE 340 name is tried first. On a hit,
                                ' the 340 name stays in the key.
                                If Not matchFound Then
                                    inputGlass = glassDescription.Replace("LoE 240", "LoE 340")
                                    Dim attrStmt As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                                        "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                                        "' AND Attr3 LIKE '" & (glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix).Replace("'", "''") & "%'"
                                    Dim datatableref As DataTable = Nothing
                                    FillAttributeDataset(attrStmt, datatableref)
                                    If Not datatableref Is Nothing AndAlso datatableref.Rows.Count > 0 Then
                                        matchFound = True
                                    End If
                                End If
                                If Not matchFound Then
                                    ' Next the table is tried under the solar-control name: the
                                    ' exact triple-glazed string maps to it directly, and
                                    ' descriptions without "/" have the 240 insulated wording
                                    ' replaced.
                                    If glassDescription = "H-K LoE 240 surface #2/LoE 180 surface #5" Then
                                        inputGlass = "Solar Advanced Control Low-E"
                                    ElseIf Not glassDescription.Contains("/") Then
                                        inputGlass = glassDescription.Replace("H-K LoE 240 Insulated", "Solar Advanced Control Low-E")
                                        inputGlass = inputGlass.Replace("Thermal Plus", "with Thermal Plus")
                                    End If
                                    ' Only a description that has been turned into the solar name
                                    ' is probed. A description containing "/" that is not the
                                    ' exact triple string keeps the 340 form, skips this probe,
                                    ' and then reverts below.
                                    If inputGlass.Contains("Solar") Then
                                        Dim attrStmt As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                                            "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                                            "' AND Attr3 LIKE '" & (glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix).Replace("'", "''") & "%'"
                                        Dim datatableref As DataTable = Nothing
                                        FillAttributeDataset(attrStmt, datatableref)
                                        If Not datatableref Is Nothing AndAlso datatableref.Rows.Count > 0 Then
                                            matchFound = True
                                        End If
                                    End If
                                End If
                                ' When neither alternative matched, the original 240 description
                                ' goes into the key.
                                If Not matchFound Then
                                    inputGlass = glassDescription
                                End If
                            ElseIf glassDescription.Contains("LoE 340") Then
                                ' For LoE 340 glass the name is probed as it is. On a miss, the
                                ' key switches to the 240 name without probing that name.
                                If Not matchFound Then
                                    Dim attrStmt As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                                        "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                                        "' AND Attr3 LIKE '" & (glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix).Replace("'", "''") & "%'"
                                    Dim datatableref As DataTable = Nothing
                                    FillAttributeDataset(attrStmt, datatableref)
                                    If Not datatableref Is Nothing AndAlso datatableref.Rows.Count > 0 Then
                                        matchFound = True
                                    End If
                                End If
                                If Not matchFound Then
                                    inputGlass = glassDescription.Replace("LoE 340", "LoE 240")
                                End If
                            ElseIf glassDescription.Contains("Solar Advanced Control Low-E") Then
                                ' Solar-control glass is probed as it is. On a miss, triple
                                ' glazing switches to the fixed 240/180 two-surface name, and
                                ' other glazing goes back to the 240 insulated wording.
                                If Not matchFound Then
                                    Dim attrStmt As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                                        "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                                        "' AND Attr3 LIKE '" & (glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix).Replace("'", "''") & "%'"
                                    Dim datatableref As DataTable = Nothing
                                    FillAttributeDataset(attrStmt, datatableref)
                                    If Not datatableref Is Nothing AndAlso datatableref.Rows.Count > 0 Then
                                        matchFound = True
                                    End If
                                End If
                                If Not matchFound Then
                                    If glassTranslation = "Triple Glazed" Then
                                        inputGlass = "H-K LoE 240 surface #2/LoE 180 surface #5"
                                    Else
                                        inputGlass = glassDescription.Replace("Solar Advanced Control Low-E", "H-K LoE 240 Insulated")
                                        inputGlass = inputGlass.Replace("with Thermal Plus", "Thermal Plus")
                                    End If
                                End If
                            End If
                            ' The string added here is the Attr3 prefix used in the best-match
                            ' loop. Its fields line up with the unit-level string built in the
                            ' Else branch below.
                            alAttrSearchInput.Add(glassTranslation & "," & inputGlass & "," & outputGlass & attrSuffix)
                        End If
                    Next
                End If
            Next
        Else
            ' Without glass subunits, one string is built from unit-level values: the raw glass
            ' answer, an empty glass type, an empty gas field and only the first bar size.
            alAttrSearchInput.Add(glassTranslation & "," & glass & "," & glassTypeTranslation & "," & gasTranslation & "," & glassSpacer & "," & glassGrilleStyle & "," & glassInternalSpacers & "," & glassBarSize1 & "," & glassStileRailInfo)
        End If

        '** Find Best Match
        Dim bestMatchCounter As Integer = 18 'defaulted to 18 because there are exactly 18 columns in the attribute data.

        Dim bestMatchVariables As String = ""
        Dim bestMatchCounterVariable As Integer
        ' Adds 17 commas, which Split turns into 18 empty fields. This blank row replaces the term
        ' when nothing usable was found, and every rating then displays "-".
        For bestMatchCounterVariable = 1 To bestMatchCounter - 1
            bestMatchVariables = bestMatchVariables & ","
        Next

        ' The literal text "Nothing" marks that no candidate has been taken yet. The first query
        ' result always replaces it, even an empty one.
        Dim bestMatchTerm As String = "Nothing"

        Dim itamatchnumber As Integer
        ' Each search string is queried once against the same Attr1 and Attr2 keys.
        For itamatchnumber = 0 To alAttrSearchInput.Count - 1
            Dim tempValue1 As String = ""
            Dim tempQuery As String = "SELECT AttrValue FROM Milenix_Attributes_NFRC WHERE Attr1 = '" & attrOutputSearch.Replace("'", "''") & _
                "' AND Attr2 = '" & attrLocateSearch.Replace("'", "''") & _
                "' AND Attr3 LIKE '" & CStr(alAttrSearchInput(itamatchnumber)).Replace("'", "''") & "%'"
            Dim dTable As DataTable = Nothing
            FillAttributeDataset(tempQuery, dTable)

            ' Only the first returned row is read. When there are no rows, tempValue1 stays "",
            ' which later splits into a single field.
            For Each Drow As System.Data.DataRow In dTable.Rows
                tempValue1 = Drow.Item("AttrValue").ToString
                Exit For
            Next

            ' The first candidate is taken as it is, so the comparison chain below only ever runs
            ' from the second search string onward.
            If bestMatchTerm = "Nothing" Then
                'if the bestMatchTerm is not already set then set it to the new value
                bestMatchTerm = tempValue1

            ElseIf Split(tempValue1, ",").Length <> bestMatchCounter Then
                bestMatchTerm = tempValue1
            ElseIf Split(bestMatchTerm, ",").Length = bestMatchCounter Then
                ' Two 18-field rows are ranked field by field: a higher first field (U-Value)
                ' wins, then a lower third (VT), then a higher second (SHGC), then a lower fifth
                ' (CR). Example: 0.30,0.25,0.50 against 0.30,0.25,0.48 ties on U-Value, and the
                ' 0.48 row wins on VT.
                Dim tempValueArray() As String
                Dim bestMatchTermArray() As String
                tempValueArray = Split(tempValue1, ",")
                bestMatchTermArray = Split(bestMatchTerm, ",")

                Dim tempValueArrayPosition1 As String
                Dim tempValueArrayPosition2 As String
                Dim tempValueArrayPosition3 As String
                Dim tempValueArrayPosition4 As String
                Dim bestMatchTermArrayPosition1 As String
                Dim bestMatchTermArrayPosition2 As String
                Dim bestMatchTermArrayPosition3 As String
                Dim bestMatchTermArrayPosition4 As String

                tempValueArrayPosition1 = Trim(tempValueArray(0))
                bestMatchTermArrayPosition1 = Trim(bestMatchTermArray(0))
                tempValueArrayPosition2 = Trim(tempValueArray(1))
                bestMatchTermArrayPosition2 = Trim(bestMatchTermArray(1))
                tempValueArrayPosition3 = Trim(tempValueArray(2))
                bestMatchTermArrayPosition3 = Trim(bestMatchTermArray(2))
                ' Index 4 is the CR field, which is compared last. Index 3, the AL field, takes no
                ' part in the ranking.
                tempValueArrayPosition4 = Trim(tempValueArray(4))
                bestMatchTermArrayPosition4 = Trim(bestMatchTermArray(4))

                If IsNumeric(tempValueArrayPosition1) And IsNumeric(bestMatchTermArrayPosition1) Then
                    If CDec(tempValueArrayPosition1) > CDec(bestMatchTermArrayPosition1) Then
                        bestMatchTerm = tempValue1
                    ElseIf CDec(tempValueArrayPosition1) = CDec(bestMatchTermArrayPosition1) Then

                        If IsNumeric(tempValueArrayPosition3) And IsNumeric(bestMatchTermArrayPosition3) Then
                            If CDec(tempValueArrayPosition3) < CDec(bestMatchTermArrayPosition3) Then
                                bestMatchTerm = tempValue1
                            ElseIf CDec(tempValueArrayPosition3) = CDec(bestMatchTermArrayPosition3) Then

                                If IsNumeric(tempValueArrayPosition2) And IsNumeric(bestMatchTermArrayPosition2) Then
                                    If CDec(tempValueArrayPosition2) > CDec(bestMatchTermArrayPosition2) Then
                                        bestMatchTerm = tempValue1
                                    ElseIf CDec(tempValueArrayPosition2) = CDec(bestMatchTermArrayPosition2) Then

                                        If IsNumeric(tempValueArrayPosition4) And IsNumeric(bestMatchTermArrayPosition4) Then
                                            If CDec(tempValueArrayPosition4) < CDec(bestMatchTermArrayPosition4) Then
                                                bestMatchTerm = tempValue1
                                            End If
                                        ElseIf IsNumeric(bestMatchTermArrayPosition4) Then
                                            bestMatchTerm = tempValue1
                                        End If
                                    End If
                                ElseIf IsNumeric(bestMatchTermArrayPosition2) Then
                                    bestMatchTerm = tempValue1
                                End If
                            End If
                        ElseIf IsNumeric(bestMatchTermArrayPosition3) Then
                            bestMatchTerm = tempValue1
                        End If
                    End If
                ElseIf IsNumeric(bestMatchTermArrayPosition1) Then
                    bestMatchTerm = tempValue1
                End If
            End If
        Next

        ' The final term becomes the blank row if it does not split into exactly 18 fields, if its
        ' sixth field (the NFRC CPD number) is blank, or if the unit is not a Complete Unit.
        ' Example: an empty result from a query with no rows splits into one field and is
        ' replaced.
        If Split(bestMatchTerm, ",").Length <> bestMatchCounter Then
            bestMatchTerm = bestMatchVariables
        Else
            Dim bestMatchTermCheck() As String = Split(bestMatchTerm, ",")
            If Trim(bestMatchTermCheck(5)) = "" Then
                bestMatchTerm = bestMatchVariables
            ElseIf unitType <> "Complete Unit" Then
                bestMatchTerm = bestMatchVariables
            End If
        End If

        ' At this point the term always has 18 fields, so this block runs whenever the early exits
        ' did not fire.
        If Split(bestMatchTerm, ",").Length = bestMatchCounter Then

            Dim resultValues() As String
            resultValues = Split(bestMatchTerm, ",")

            ' includes Window sub question to performance rating
            Dim TPerfQuestion As QuestionGroup
            ' TPerfQuestion may be Nothing. Every write to it below is guarded, while the
            ' PerformanceRatingValues entries are written either way.
            TPerfQuestion = window.QuestionGroups.Item("Performance")
            Dim bDisplayCurrentRatings As Boolean = False

            ' Only a "Yes" answer makes the rating questions visible. Otherwise their values are
            ' still written but their visibility is left unchanged.
            Dim displayCurrentValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Performance", "Display Current NFRC Rating Info.", True, "")
            If displayCurrentValue = "Yes" Then
                bDisplayCurrentRatings = True
            End If

            Dim valuetobeset As String = ""

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(0))
            ' FormatNumber rounds to two decimals with a leading zero and without parentheses for
            ' negatives. Example: ".285" gives "0.29" and "0.3" gives "0.30". Non-numeric text,
            ' including the blank row's empty field, becomes "-".
            If IsNumeric(valuetobeset) Then
                valuetobeset = FormatNumber(valuetobeset, 2, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ' Each rating name is passed to ValidatePerformanceRatingDefinitionExists before its
            ' entry is read from PerformanceRatingValues. NotSet is cleared even when the value is
            ' "-"; the Unit ID pass at the end ignores "-" values.
            ValidatePerformanceRatingDefinitionExists(window, "U-Value")
            window.PerformanceRatingValues.Item("U-Value").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("U-Value").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("U-Value") Is Nothing Then
                TPerfQuestion.Questions.Item("U-Value").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("U-Value").Visible = True
                End If
            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(1))
            If IsNumeric(valuetobeset) Then
                valuetobeset = FormatNumber(valuetobeset, 2, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "SHGC")
            window.PerformanceRatingValues.Item("SHGC").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("SHGC").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("SHGC") Is Nothing Then
                TPerfQuestion.Questions.Item("SHGC").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("SHGC").Visible = True
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(2))
            If IsNumeric(valuetobeset) Then
                valuetobeset = FormatNumber(valuetobeset, 2, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "VT")
            window.PerformanceRatingValues.Item("VT").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("VT").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("VT") Is Nothing Then
                TPerfQuestion.Questions.Item("VT").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("VT").Visible = True
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(3))
            If IsNumeric(valuetobeset) Then
                ' AL is shown with one decimal and a "<=" prefix. Example: "0.3" gives "<=0.3" and
                ' "0" gives "<=0.0".
                valuetobeset = "<=" & FormatNumber(valuetobeset, 1, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "AL")
            window.PerformanceRatingValues.Item("AL").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("AL").NotSet = False
            ' Unlike the other ratings, AL is never made visible, even when current ratings are
            ' displayed.
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("AL") Is Nothing Then
                TPerfQuestion.Questions.Item("AL").CurrentStringValue = valuetobeset
            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(4))
            ' A numeric CR is kept exactly as the table stores it, with no rounding. Only
            ' non-numeric text is replaced by "-".
            If IsNumeric(valuetobeset) Then

            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "CR")
            window.PerformanceRatingValues.Item("CR").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("CR").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("CR") Is Nothing Then
                TPerfQuestion.Questions.Item("CR").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("CR").Visible = True
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(5))
            ' Fields 6 to 13 are text. Only blank values become "-". The CPD number and the later
            ' ES and Canada ES fields are also locked when ratings are displayed.
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "NFRC CPD #")
            window.PerformanceRatingValues.Item("NFRC CPD #").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("NFRC CPD #").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("NFRC CPD #") Is Nothing Then
                TPerfQuestion.Questions.Item("NFRC CPD #").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("NFRC CPD #").Visible = True
                    ' When displayed, each of these questions is locked, CommonLocked is set to
                    ' CommonLock.None, and RequireAllUnitsInWindowSetSelected is turned off.
                    TPerfQuestion.Questions.Item("NFRC CPD #").Locked = True
                    TPerfQuestion.Questions.Item("NFRC CPD #").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("NFRC CPD #").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(6))
            ' Field index 6 is the ES S Zone rating. Indexes 7 to 11 follow in the order S/C, N/C,
            ' N, the N and N/C door zones, and door all states.
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES S Zone")
            window.PerformanceRatingValues.Item("ES S Zone").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES S Zone").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES S Zone") Is Nothing Then
                TPerfQuestion.Questions.Item("ES S Zone").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES S Zone").Visible = True
                    TPerfQuestion.Questions.Item("ES S Zone").Locked = True
                    TPerfQuestion.Questions.Item("ES S Zone").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES S Zone").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(7))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES S/C Zone")
            window.PerformanceRatingValues.Item("ES S/C Zone").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES S/C Zone").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES S/C Zone") Is Nothing Then
                TPerfQuestion.Questions.Item("ES S/C Zone").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES S/C Zone").Visible = True
                    TPerfQuestion.Questions.Item("ES S/C Zone").Locked = True
                    TPerfQuestion.Questions.Item("ES S/C Zone").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES S/C Zone").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(8))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES N/C Zone")
            window.PerformanceRatingValues.Item("ES N/C Zone").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES N/C Zone").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES N/C Zone") Is Nothing Then
                TPerfQuestion.Questions.Item("ES N/C Zone").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES N/C Zone").Visible = True
                    TPerfQuestion.Questions.Item("ES N/C Zone").Locked = True
                    TPerfQuestion.Questions.Item("ES N/C Zone").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES N/C Zone").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(9))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES N Zone")
            window.PerformanceRatingValues.Item("ES N Zone").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES N Zone").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES N Zone") Is Nothing Then
                TPerfQuestion.Questions.Item("ES N Zone").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES N Zone").Visible = True
                    TPerfQuestion.Questions.Item("ES N Zone").Locked = True
                    TPerfQuestion.Questions.Item("ES N Zone").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES N Zone").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(10))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES Door N & N/C Zones")
            window.PerformanceRatingValues.Item("ES Door N & N/C Zones").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES Door N & N/C Zones").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES Door N & N/C Zones") Is Nothing Then
                TPerfQuestion.Questions.Item("ES Door N & N/C Zones").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES Door N & N/C Zones").Visible = True
                    TPerfQuestion.Questions.Item("ES Door N & N/C Zones").Locked = True
                    TPerfQuestion.Questions.Item("ES Door N & N/C Zones").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES Door N & N/C Zones").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(11))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "ES Door All 50 States")
            window.PerformanceRatingValues.Item("ES Door All 50 States").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("ES Door All 50 States").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("ES Door All 50 States") Is Nothing Then
                TPerfQuestion.Questions.Item("ES Door All 50 States").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("ES Door All 50 States").Visible = True
                    TPerfQuestion.Questions.Item("ES Door All 50 States").Locked = True
                    TPerfQuestion.Questions.Item("ES Door All 50 States").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("ES Door All 50 States").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(12))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ' Field index 12 is the Canada ES text. Index 13 is the Canada ER number.
            ValidatePerformanceRatingDefinitionExists(window, "Canada ES")
            window.PerformanceRatingValues.Item("Canada ES").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("Canada ES").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("Canada ES") Is Nothing Then
                TPerfQuestion.Questions.Item("Canada ES").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("Canada ES").Visible = True
                    TPerfQuestion.Questions.Item("Canada ES").Locked = True
                    TPerfQuestion.Questions.Item("Canada ES").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("Canada ES").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(13))
            If IsNumeric(valuetobeset) Then
                ' A Canada ER value of zero or below, or one that is not numeric, is shown as "-".
                ' A positive number is kept exactly as it is stored.
                If CSng(valuetobeset) <= 0 Then
                    valuetobeset = "-"
                End If
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "Canada ER")
            window.PerformanceRatingValues.Item("Canada ER").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("Canada ER").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("Canada ER") Is Nothing Then
                TPerfQuestion.Questions.Item("Canada ER").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("Canada ER").Visible = True
                    TPerfQuestion.Questions.Item("Canada ER").Locked = True
                    TPerfQuestion.Questions.Item("Canada ER").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("Canada ER").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(14))
            ' Field index 14 gets the same two-decimal formatting as U-Value. Index 15 gets the
            ' same "<=" one-decimal form as AL.
            If IsNumeric(valuetobeset) Then
                valuetobeset = FormatNumber(valuetobeset, 2, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "Metric U-Value")
            window.PerformanceRatingValues.Item("Metric U-Value").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("Metric U-Value").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("Metric U-Value") Is Nothing Then
                TPerfQuestion.Questions.Item("Metric U-Value").CurrentStringValue = valuetobeset
                If bDisplayCurrentRatings Then
                    TPerfQuestion.Questions.Item("Metric U-Value").Visible = True
                    TPerfQuestion.Questions.Item("Metric U-Value").Locked = True
                    TPerfQuestion.Questions.Item("Metric U-Value").CommonLocked = CommonLock.None
                    TPerfQuestion.Questions.Item("Metric U-Value").RequireAllUnitsInWindowSetSelected = False
                End If

            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(15))
            If IsNumeric(valuetobeset) Then
                valuetobeset = "<=" & FormatNumber(valuetobeset, 1, TriState.True, TriState.False, TriState.UseDefault)
            Else
                valuetobeset = "-"
            End If
            ValidatePerformanceRatingDefinitionExists(window, "Metric AL")
            window.PerformanceRatingValues.Item("Metric AL").DisplayTextValue = valuetobeset
            window.PerformanceRatingValues.Item("Metric AL").NotSet = False
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("Metric AL") Is Nothing Then
                ' Like AL, the metric AL question is only given its value and is never made
                ' visible here.
                TPerfQuestion.Questions.Item("Metric AL").CurrentStringValue = valuetobeset
            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(16))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If
            ' Field index 16 goes only to this product-code question. No performance rating entry
            ' is written for it.
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("KK NFRC Product Code") Is Nothing Then
                TPerfQuestion.Questions.Item("KK NFRC Product Code").CurrentStringValue = valuetobeset
            End If

            'GetPerformance Rating
            valuetobeset = Trim(resultValues(17))
            If valuetobeset = "" Then
                valuetobeset = "-"
            End If

            ' Field index 17, the last of the 18, goes only to the Door Panel Configuration
            ' question.
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("Door Panel Configuration") Is Nothing Then
                TPerfQuestion.Questions.Item("Door Panel Configuration").CurrentStringValue = valuetobeset
            End If

            ' The description has up to three lines: the upper-case product tree, a material line
            ' chosen by series, and the upper-case glass text followed by the gas description
            ' built in the loop.
            If Not TPerfQuestion Is Nothing AndAlso Not TPerfQuestion.Questions.Item("NFRC Description") Is Nothing Then
                Dim newString As String = ""
                newString = productTree.ToUpper
                ' A series not listed here adds no material line. For the last listed series, a
                ' model containing "Wood" picks the first of its two material names.
                Select Case baseSeries
                    Case "Heritage Series", "Advantage Series"
                        newString &= vbCrLf & "WOOD"

                    Case "Classic Series", "Ultra Series", "VistaLuxe Collection"
                        newString &= vbCrLf & "ALUM CLAD"

                    Case "Latitude Series", "Windquest Series", "Teutonic Series"
                        newString &= vbCrLf & "VINYL"

                    Case "Forgent Series"
                        If model.Contains("Wood") Then
                            newString &= vbCrLf & "GLASTRA/WOOD"
                        Else
                            newString &= vbCrLf & "GLASTRA"
                        End If
                End Select

                ' The glass line appears only when there is a glass answer. The gas text is
                ' appended only when at least one subunit produced a gas field.
                If glass <> "" Then
                    newString = newString & vbCrLf & glass.ToUpper
                    If gasDescription <> "" Then
                        newString = newString & ", " & gasDescription
                    End If
                End If
                TPerfQuestion.Questions.Item("NFRC Description").CurrentStringValue = newString
            End If
        End If

        ' Unit ID shows the window's VisualIndicator and starts as not set. The loop below marks
        ' it set as soon as one real rating is found.
        ValidatePerformanceRatingDefinitionExists(window, "Unit ID")
        window.PerformanceRatingValues.Item("Unit ID").DisplayTextValue = window.VisualIndicator
        window.PerformanceRatingValues.Item("Unit ID").NotSet = True
        For Each PRF As PerformanceRatingValue In window.PerformanceRatingValues
            If PRF.DefinitionBackendName <> "Unit ID" Then
                ' A rating counts only when it is set, applicable, and neither blank nor "-".
                ' Example: a blank-row result has every table rating at "-", so Unit ID stays not
                ' set.
                If Not (PRF.NotSet Or PRF.NotApplicable) Then
                    If Not (PRF.DisplayTextValue = "" Or PRF.DisplayTextValue = "-") Then
                        ' Ratings whose back-end name starts with "DP" count only when their text
                        ' is numeric and does not start with "-". All other ratings count whatever
                        ' their text.
                        If PRF.DefinitionBackendName.StartsWith("DP") = False OrElse (IsNumeric(PRF.DisplayTextValue) AndAlso Not PRF.DisplayTextValue.StartsWith("-")) Then
                            window.PerformanceRatingValues.Item("Unit ID").NotSet = False
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
    End Sub
End Class
