' Fills in a door's subunit answers from its chosen Panel Style, turning one unit-level answer
' into the rails, stiles, rows, columns and panel types that make up the layout. The single method
' first reads the unit's Panel Style, Panel Groove and Panel Profile answers and derives Raised or
' Flat from the profile. For stile-and-rail product types it then writes the outer stile and rail
' widths. Next it matches the Panel Style text against a fixed list of styles and issues a
' sequence of subunit answers through zSetStandardSubUnit_QuestionAnswer_Copy and
' zSetStandardSubUnit_DimensionCurrentAnswer_Copy. The derived wood panel type and the groove code
' are the only values shared across cases; the rest are literals, and the width step runs before
' the style match, so it applies even when the method exits early.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ARKModelsLibrary
Imports ZALDETIA.FrameSpecLibrary
Imports ZALDETIA.DoorSpecLibrary

Imports ZALDETIA.Basic

Imports ARKCommon
Imports ARKSharedFunctions


Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary
#Region "Method Files Declarations DO NOT ALTER OR REMOVE COMMENTS"

#End Region
#Region " Window Question Definitions "
    ''' <summary>
    ''' Every helper call receives the same window, so all reads and writes land on that one window;
    ''' the method keeps no state beyond its locals and returns nothing, working only through the
    ''' answers it writes.
    ''' </summary>
    Private Sub zGetRaisedPanelDoorSubunits(ByVal SourceWindow As AWindow)
        'Add any special rules for the subunits on this Window Style here.
        Dim sCurrentPanelDesign As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        ' The groove code is read once here and later passed straight through as the Panel
        ' Configuration answer for PL 4082, S 4082 and the PA, PR and PAS styles ending 4661 and
        ' 4982; the other styles pass the literal None or Cross Buck instead.
        Dim sCurrentGrooveCode As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Groove", True, "")
        Dim sCurrentHingeStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' This holds the value later written as Wood Panel Type on each wood panel; after the test
        ' below it is only ever Raised or Flat.
        Dim sCurrentWoodPanelStyle As String

        ' This is consulted only when the product type is a stile-and-rail door, where it selects
        ' the 3 inch outer frame over the wider set.
        Dim blnIsFoldingDoor As Boolean = CC_IsFoldingWindow(SourceWindow)

        ' Panel Profile only decides the Raised or Flat choice below; it is never passed to a
        ' subunit directly.
        Dim sCurrentPanelProfile As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Profile", True, "")
        'Now we need to set the Wood Panel Type for all the Wood Panels.  
        'We know that it is a raised panel because it was defaulted this way when we set the Hand Rail
        sCurrentWoodPanelStyle = "Raised"
        ' String.Contains is an ordinal, case-sensitive substring test. A profile containing Flat
        ' anywhere, for example Flat Panel, gives Flat, while a lower-case flat, or any profile
        ' without that exact text, keeps Raised.
        If sCurrentPanelProfile.Contains("Flat") Then
            sCurrentWoodPanelStyle = "Flat"
        End If

        Dim sRailOrStileFaceDimension As String = ""

        ' The product type is turned into text and tested for a substring, so any product type
        ' whose name contains StileAndRailDoor gets the outer widths set here. Other product types
        ' go straight to the style match with their widths untouched.
        If SourceWindow.ProductType.ToString().Contains("StileAndRailDoor") Then
            ' Folding doors get a uniform frame with all four outer members at 3 inches. The other
            ' branch uses 4 17/32 inches (4.53125) on the stiles and head rail and 7 9/16 inches
            ' (7.5625) on the sill rail.
            If blnIsFoldingDoor = True Then
                ' Dimension answers are passed as text ending in an inch mark; inside a VB string
                ' literal a doubled quote is one quote character, so this literal is the digit 3
                ' followed by a single quote mark.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Left Stile", _
                                    "Stile Width", "3""", "")
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Right Stile", _
                                    "Stile Width", "3""", "")
                ' The rails are answered through the Rail Width question rather than Stile Width,
                ' and all four outer members pass an empty last argument, unlike the row-scoped
                ' calls further down.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Head Rail", _
                                    "Rail Width", "3""", "")
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Sill Rail", _
                                    "Rail Width", "3""", "")
            Else
                ' On a non-folding stile-and-rail door the stiles and the head rail share 4 17/32
                ' inches, so the left, right and top of the frame are equal in width.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Left Stile", _
                                    "Stile Width", "4 17/32""", "")
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Right Stile", _
                                    "Stile Width", "4 17/32""", "")
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Head Rail", _
                                    "Rail Width", "4 17/32""", "")
                ' The sill rail is the widest outer member at 7 9/16 inches, 3 1/32 inches (7.5625
                ' minus 4.53125 is 3.03125) wider than the head rail.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Sill Rail", _
                                    "Rail Width", "7 9/16""", "")

            End If
        End If
        ' The whole Panel Style answer is matched against literal texts. A style with no matching
        ' Case leaves the Select without any layout answer written; only the outer widths above
        ' will have been set.
        Select Case sCurrentPanelDesign
            ' Exit Sub leaves before any layout answer is written, but after the stile and rail
            ' widths, which have already been set for stile-and-rail doors.
            Case "Configure Panel Style"
                'Get out we are doing this by PAK
                Exit Sub
            ' Full Lite puts Glass on the Opening itself and takes every divider count to zero,
            ' leaving one undivided glass area.
            Case "Full Lite"   'Sub door has No Panel

                ' The glass answer goes on the Opening rather than on a row, matching the
                ' zero-rail count set on the next line; Full Panel below writes its Wood answer at
                ' the same level.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                ' Zero rails on the Opening leaves a single area; the layouts below use 1 to 3
                ' rails to give 2 to 4 rows.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")

                ' Rows 1 to 4 each get zero stiles and, below, zero rails, which covers every row
                ' name used by any case in this method; Row 4 is the highest, reached by the
                ' three-rail layouts.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                ' Rail counts are zeroed per row only in this case; every other case writes its
                ' rail count on the Opening alone.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")

            ' Full Panel is the wood counterpart of Full Lite: one undivided area, with Wood as
            ' the panel type and grilles set to None.
            Case "Full Panel"   'Sub door has one panel over glass
                ' Grille Type is the only question answer here written with an empty subunit name.
                ' It is set to None in the styles that have no glass: Full Panel, 6 Panels, 8
                ' Panels, the four 4082 styles and the three panel-over-panel styles.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                ' Both rails and stiles are zeroed on the Opening, so the one wood panel spans the
                ' whole area.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")

                'You have to set the wood panel type if you set the panel type to wood or it will freak out
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Opening")
                ' These Wood Panel answers take Opening as their last argument, the level where
                ' Panel Type was made Wood; the row-based styles pass a row name in the same
                ' position, tying each Wood Panel answer to the area that was made Wood.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Opening")

            ' Two style texts share this case, so 1 Lite Over Pet Portal receives exactly the same
            ' answers as 1 Lite Over 1 Panel.
            Case "1 Lite Over 1 Panel", "1 Lite Over Pet Portal"
                ' Only this case and the three multi-lite cases that follow give an intermediate
                ' rail a width, each naming Intermediate Rail 1 at 8 inches, and each sets it
                ' before the rail count.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 1", _
                     "Intermediate Rail Width", "8""", "")
                ' One rail splits the door into Row 1 and Row 2; here Row 1 is made wood and Row 2
                ' glass.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")

                ' Each row gets its own zero stile count, so neither row is split into columns.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                'You have to set the wood panel type if you set the panel type to wood or it will freak out
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                ' These Wood Panel answers take Row 1 as their last argument, aiming them at the
                ' panel in the row that was just made Wood.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                ' Row 2 receives no Wood Panel answers because its panel type is glass.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Two glass rows divided by an 8 inch rail; no wood panel is involved, so neither the
            ' wood panel type nor the groove code is used in this case.
            Case "1 Lite Over 1 Lite"
                ' The width is set before the rail count, the same order as the lite-over-panel
                ' case above.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 1", _
                    "Intermediate Rail Width", "8""", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Two rails give three rows, Row 1 to Row 3, each left undivided and set to glass;
            ' only Intermediate Rail 1 is given a width.
            Case "1 Lite Over 1 Lite Over 1 Lite"
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 1", _
    "Intermediate Rail Width", "8""", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "2", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Three rails give four glass rows, the most rows any case builds; again only
            ' Intermediate Rail 1 receives the 8 inch width.
            Case "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite"  '4, 3 foot glass areas
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 1", _
    "Intermediate Rail Width", "8""", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "3", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' One rail plus one stile in Row 1 gives two wood columns in Row 1 and a single glass
            ' area in Row 2.
            Case "1 Lite Over 2 Panels"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                ' Column answers carry Row 1 as their last argument because the same column names
                ' recur in each split row. Here they are issued before Row 1's stile count,
                ' whereas 2 Lites Over 2 Panels sets the count first.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Both rows are split by one stile, giving a two-by-two grid with two wood columns in
            ' Row 1 and two glass columns in Row 2.
            Case "2 Lites Over 2 Panels"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                ' Panel Type is set on the whole of Row 1 here and again on each of its columns
                ' further down; Row 2 likewise gets Glass at row level and per column.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

                ' These per-column answers repeat the row-level ones above, with each column
                ' paired to its row through the last argument.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")

            ' Cross buck layout: Row 1 is one wood panel whose Panel Configuration is Cross Buck
            ' with wood sub panels, and Row 2 is glass.
            Case "1 Lite Over Cross Buck Panels"     '3 cross buck panels
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                ' Unlike the other Panel Configuration answers, this one and the Sub Panel Type
                ' that follows pass an empty last argument instead of a row name, and both are
                ' issued before Row 1 is made Wood.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "Cross Buck", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Sub Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                ' Every wood panel answer in this case uses the same Raised or Flat value, so the
                ' profile choice reaches the outer wood panel and all four of its named sub
                ' panels.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                ' The Top, Bottom, Left and Right Wood Panel answers take Wood Panel as their last
                ' argument, one level below the Row 1 scope used for the outer panel.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Top Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Wood Panel")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Bottom Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Wood Panel")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Left Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Wood Panel")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Right Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Wood Panel")

                ' Row 2 stays one undivided glass area.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Six panels are built as three rows of two: two rails make Row 1 to Row 3, each row
            ' gets one stile, and each of the six column cells is set to Wood.
            Case "6 Panels"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "2", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                ' Only Row 1 gets a row-level Wood answer; Rows 2 and 3 become Wood only through
                ' the per-column answers at the end of this case.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                ' The Wood Panel pair is repeated for each row by changing only the last argument,
                ' so every row carries its own Raised or Flat value and a None configuration.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3")
                ' Six column answers, two per row, cover each cell; the column names repeat, and
                ' only the row in the last argument tells them apart.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")

            ' Eight panels are built as four rows of two. All eight column answers come first and
            ' the row stile counts and wood panel answers after, the reverse of the 6 Panels
            ' order.
            Case "8 Panels"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                ' Three rails give four rows, the same count as the four-lite case, but every cell
                ' here is wood.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "3", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 4")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 4")

                ' No row-level Panel Type is written in this case; each row is Wood only through
                ' its two column answers above.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 4")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 4")

            ' PA 4661, PA 4982, PAS 4661 and PAS 4982 issue the same sequence: one rail, a wood
            ' Row 1 whose Panel Configuration is the unit's groove code, and a glass Row 2.
            Case "PA 4661"
                'One panel over one glass
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                ' Whatever the Panel Groove answer holds becomes the Panel Configuration here,
                ' where most other styles write a fixed None.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            ' PA 4662 matches 1 Lite Over 2 Panels call for call: two wood columns in Row 1 with a
            ' None configuration and a glass Row 2, so the groove code is not used.
            Case "PA 4662"
                'two panel (glazing area off head) over one panel
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            ' The same calls as PA 4661: one rail, a grooved wood Row 1 and a glass Row 2.
            Case "PA 4982"
                'one panel over one panel over one glass
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            ' Two wood rows with no glass, each given the groove code as its Panel Configuration,
            ' with grilles set to None. R 4082 below is identical except that it writes None
            ' instead of the groove code.
            Case "PL 4082"
                'one panel over one raised  (not flat)
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                ' Grille Type None is set in all four 4082 styles, none of which has a glass row.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                ' Row 2 is made Wood and then given its own Wood Panel pair scoped to Row 2, the
                ' same two steps Row 1 received.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 2")
            Case "R 4082"
                'one panel over one raised  (not flat)
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                ' A fixed None is written here where PL 4082 passes the groove code, so the Panel
                ' Groove answer has no effect on this style.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")
            ' S 4082 is PL 4082 plus a head rail shape: the same two grooved wood rows, followed
            ' by Head Rail Shape RectOutArchIn on the outer Head Rail.
            Case "S 4082"
                'one panel over one raised and shaped (not flat)
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 2")
                ' Head Rail Shape is written after all the row answers and names the Head Rail
                ' subunit directly with an empty last argument; S 4082, T 4082 and the three PR
                ' styles are the cases that set it.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")
            ' T 4082 equals R 4082 plus the RectOutArchIn head rail: two wood rows with a None
            ' configuration, so the groove code is not used.
            Case "T 4082"
                'one panel over one raised and shaped with raised hand rail
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")

            ' PR 4661 is PA 4661 with the shaped head rail added as its last step.
            Case "PR 4661"
                'one raised panel over one glass
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")
            ' PR 4662 writes the Wood Panel pair three times, scoped to Row 1, Column 1 and Column
            ' 2, all with a None configuration. Its column Panel Type answers use Row 1 as the
            ' last argument, while their wood panel answers use the column name.
            Case "PR 4662"
                'two raised panels (glazing area off head) over one panel
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                ' The column-scoped Wood Panel answers sit alongside the Row 1 pair above, so the
                ' same Raised or Flat value and None configuration are written at both row and
                ' column level.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Column 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Column 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Column 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Column 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")
            ' PR 4982 issues the same calls as PR 4661: one rail, a grooved wood Row 1, a glass
            ' Row 2 and the shaped head rail.
            Case "PR 4982"
                'one raised panel over one panel  over one glass with raised hand rail
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")

            ' PAS 4661 repeats PA 4661 call for call, with no head rail shape.
            Case "PAS 4661"
                'one raised panel over one glass
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            ' PAS 4662 is PA 4662 plus a row-level Wood answer on Row 1. Its configuration stays
            ' None, so the groove code is not used.
            Case "PAS 4662"
                'two raised panels (glazing area off head) over one panel
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                ' This row-level Wood answer follows the column answers and the stile count; it is
                ' the only difference from PA 4662.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            ' Identical to PAS 4661 and PA 4982: a grooved wood Row 1 over a glass Row 2.
            Case "PAS 4982"
                'one raised panel over one panel  over one glass
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", sCurrentGrooveCode, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' Two undivided wood rows, each with its own Wood Panel pair and a None configuration,
            ' and grilles set to None; this matches R 4082 call for call.
            Case "1 Panel Over 1 Panel"
                'Single panel with no lite
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")

                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")

            ' One stile in Row 1 gives two wood columns there, while Row 2 stays one undivided
            ' wood area; grilles are set to None.
            Case "1 Panel Over 2 Panels"
                'One panel over two panels
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                ' This case and 2 Panels Over 2 Panels are the only ones that set Intermediate
                ' Stile Location Entry. They answer Standard through the dimension helper even
                ' though the value is a word rather than a measurement.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")

                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                ' Row 2 has no stile, so it stays one undivided area.
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")

            ' A two-by-two wood grid: one rail, one stile in each row, Intermediate Stile 1 and 2
            ' each placed at Standard, and all four cells made Wood at both row and column level.
            Case "2 Panels Over 2 Panels"
                'Two panels over two panels
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                ' Each stile location is set right after a row's stile count: Intermediate Stile 1
                ' follows Row 1's count, and Intermediate Stile 2 follows Row 2's.
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Location Entry", "Standard", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")

            ' The three 1 Lite Over 1 Panel cross rail styles write identical answers: one rail, a
            ' wood Row 1 with a None configuration and a glass Row 2. No intermediate rail width
            ' is written for them, so this method does not apply the sizes and heights in the
            ' style text.
            Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 24"""
                'One lite over one panel - Cross Rail at 24"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 30"""
                'One lite over one panel - Cross Rail at 30"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            Case "1 Lite Over 1 Panel - 8"" Cross Rail at 40"""
                'one glass over one panel - Cross Rail at 40"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' The three 1 Lite Over 2 Panels cross rail styles likewise match each other and the
            ' plain 1 Lite Over 2 Panels case: two wood columns in Row 1 and a glass Row 2.
            Case "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 24"""
                'One lite over two panels - Cross Rail at 24"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            Case "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30"""
                'One lite over two panels - Cross Rail at 30"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

            ' This is the last case. A Panel Style text that differs from every Case string, even
            ' only in spacing, leaves the Select without writing any layout answer.
            Case "1 Lite Over 2 Panels - 8"" Cross Rail at 40"""
                'One lite over two panels - Cross Rail at 40"
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", sCurrentWoodPanelStyle, "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                Call zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
        End Select
    End Sub
#End Region
End Class
