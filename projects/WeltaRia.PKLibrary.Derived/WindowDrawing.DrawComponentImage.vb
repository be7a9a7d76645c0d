' Finds the first window in the common object that is a sub-unit or stand-alone component part,
' excluding the stand-alone window and door weatherstrip parts. It builds lookup keys for that
' window, resolves an image file name from fixed rules or a database query, and adds a "Component
' Image" layer to the common object's drawing. Control passes through four stages in order:
' picking the window, deriving the keys, resolving the image path, and then sizing and placing an
' outlined region beside the window group's bounding box. The image name in strImagePath is
' carried through every stage and can be replaced at several points, so later assignments win.
Imports ZALDETIA.Core.IO
Imports ZALDETIA.Controls.RenderControl.Primes
Imports WeltaRia
Imports System.IO
Imports System.Drawing
Imports WeltaRia.VSAPKLibrary

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Works only by side effect, adding at most one layer to SourceCommon.oPC.oLayers. Nothing is
    ''' drawn if no window qualifies, if the category test fails, or if the chosen window has no sub
    ''' mull group.
    ''' </summary>
    Private Sub DrawComponentImage(ByRef SourceCommon As AVSACommon)
        ' Pixel size of the image file read from disk, used only to work out the outline's aspect
        ' ratio.
        Dim intHeight As Single
        Dim intWidth As Single
        Dim strComponentNum As String
        Dim strComponentPriceCode As String
        Dim strComponentSeries As String
        Dim oSMG As MullHelpers.SubMullGroup
        ' Stays Nothing when no window qualifies, and then the whole method does nothing.
        Dim oFirstWindowThatIsnotOtherComponent As WeltaRia.AWindow = Nothing
        Dim lclSql As String
        Dim lclds As DataSet
        Dim lcldt As DataTable
        Dim lclda As PKDataAccess
        Dim strImagePath As String
        ' Declared as Object, so AddLine, setImage and SetImage are bound at run time against the
        ' DrawRegion assigned later.
        Dim rdDisplayParameters As Object
        Dim datX1 As Single
        Dim datY1 As Single
        Dim intX1 As Single
        Dim intY1 As Single
        Dim intX2 As Single
        Dim intY2 As Single
        Dim intImageWidth As Single
        Dim intImageHeight As Single
        Dim strPartCategory As String
        Dim strImageFile As String
        Dim strLocalPath As String
        Dim bImage As Byte()
        ' Longer image side divided by the shorter side, always 1 or more, used to stretch one
        ' side of a 50-unit outline.
        Dim ratio As Single

        'Will track what mull/sub mull group a part/component is in.. and place the item accordingly
        For Each oWin As WeltaRia.AWindow In SourceCommon.Windows
            'See if the window is a Sub unit included component (SO-9601)
            'See if the window is a stand alone configured hardware part (SO-5745)
            'See if the window is a stand alone vinyl extrusion part (SO-6352)
            If ((CC_IsSubUnitIncludedComponentParts(oWin)) Or _
               (CC_IsStandAloneComponentPartsWoodPart(oWin)) Or _
               (CC_IsStandAloneConfiguredHardwareParts(oWin)) Or _
               (CC_IsStandAloneComponentPartsVinylExtrusion(oWin))) AndAlso _
               Not (CC_IsStandAloneComponentPartsWindowWeatherstrip(oWin) Or _
                    CC_IsStandAloneComponentPartsDoorWeatherstrip(oWin)) Then
                ' Only the first qualifying window in collection order is used, and any later
                ' qualifying windows are ignored.
                oFirstWindowThatIsnotOtherComponent = oWin
                Exit For
            End If
        Next
        If oFirstWindowThatIsnotOtherComponent IsNot Nothing Then
            ' And binds tighter than Or, so the "Component Part Kit" exclusion applies only to the
            ' other-component test, and any one of the remaining checks qualifies on its own. Or
            ' does not short-circuit, so every CC_ check runs.
            If (CC_IsComponentPartsOtherComponent(oFirstWindowThatIsnotOtherComponent)) And GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Unit", "Unit Type", True) <> "Component Part Kit" Or _
                CC_IsComponentPartsHardware(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsFrameComponents(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsSashComponents(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsWeatherstrip(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsMiscKit(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsStopsOperatorCover(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsHardwareService(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsFrameComponentsService(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsSashComponentsService(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsWeatherstripService(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsComponentPartsMiscKitService(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) Or _
                CC_IsStandAloneConfiguredHardwareParts(oFirstWindowThatIsnotOtherComponent) _
                Then
                ' Pipe-delimited result of the custom lookup, holding price code, series and part
                ' category in that order.
                Dim strReturnComponentNumber As String

                'SO-9497 - Code should not use any code that is around the door profile or price code to determine component number. All
                'components needed for a unit selected from a cutsheet should by the BOM export now.
                strComponentNum = ""
                strComponentPriceCode = ""
                strComponentSeries = ""
                strPartCategory = ""
                strImagePath = ""

                ' The raw string is used in two ways: it is split into keys below, and it is also
                ' used whole as the part number for configured hardware and vinyl extrusion.
                strReturnComponentNumber = CustomString("ReturnComponentLookup", SourceCommon, oFirstWindowThatIsnotOtherComponent)

                'SO-9993 - Need to have same logic for looking for the vinyl component.
                If (CC_IsVinyl(oFirstWindowThatIsnotOtherComponent)) Then
                    ' Vinyl hardware maps to group 544, and vinyl frame or sash components map to
                    ' 554. Other vinyl categories leave the group empty.
                    If (CC_IsComponentPartsHardware(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "544"
                    ElseIf (CC_IsComponentPartsFrameComponents(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "554"
                    ElseIf (CC_IsComponentPartsSashComponents(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "554"
                    End If

                ElseIf Not CC_IsVinyl(oFirstWindowThatIsnotOtherComponent) Then
                    ' 576 is the default non-vinyl group, except for casings, wood parts, door and
                    ' window hardware, glazing bead and vinyl extrusion.
                    If (Not CC_IsComponentPartsExtCasing(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsComponentPartsIntCasing(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsDoorHandleSets(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsDoorHinges(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsDoorStrikes(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsDoorLockingHardware(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsWindowOperatingHardware(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsComponentPartsGlazingBead(oFirstWindowThatIsnotOtherComponent)) _
                        And (Not CC_IsStandAloneComponentPartsVinylExtrusion(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "576"
                    End If

                    ' These checks run one after another with no ElseIf, so the last match wins. A
                    ' casement weatherstrip part first gets 576 and then 549, and a folding unit
                    ' weatherstrip part ends with 604.
                    If (CC_IsCasement(oFirstWindowThatIsnotOtherComponent) Or CC_IsAwning(oFirstWindowThatIsnotOtherComponent)) And (CC_IsComponentPartsHardware(oFirstWindowThatIsnotOtherComponent) Or CC_IsComponentPartsHardwareService(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "588"
                    End If

                    If (CC_IsCasement(oFirstWindowThatIsnotOtherComponent) Or CC_IsAwning(oFirstWindowThatIsnotOtherComponent)) And (CC_IsComponentPartsWeatherstrip(oFirstWindowThatIsnotOtherComponent) Or CC_IsComponentPartsWeatherstripService(oFirstWindowThatIsnotOtherComponent)) Then
                        strComponentNum = "549"
                    End If

                    If CC_IsFoldingDoorOrWindow(oFirstWindowThatIsnotOtherComponent) And (CC_IsComponentPartsWeatherstrip(oFirstWindowThatIsnotOtherComponent) Or (CC_IsComponentPartsWeatherstripService(oFirstWindowThatIsnotOtherComponent))) Then
                        strComponentNum = "604"
                    End If

                    'SO-14805 - The implementation of wood parts.
                    If (CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent)) Then
                        ' Wood parts were kept out of the 576 default and get 642 here.
                        strComponentNum = "642"
                    End If
                End If
                If CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) = False Then
                    ' Wood parts skip this split and take their keys from the block that follows.
                    Dim lstDataParts() As String
                    lstDataParts = Split(strReturnComponentNumber, "|")
                    ' A key is read only if the string has enough pipes. "A" gives nothing, "A|B"
                    ' gives only price code A, and "A|B|C" gives price code A, series B and
                    ' category C. An empty string splits to one element, so all three keys stay
                    ' empty.
                    If UBound(lstDataParts) > 0 Then strComponentPriceCode = lstDataParts(0)
                    If UBound(lstDataParts) > 1 Then strComponentSeries = lstDataParts(1)
                    If UBound(lstDataParts) >= 2 Then strPartCategory = lstDataParts(2)
                End If

                'SO-14805 - The implementation of wood parts.
                If CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) = True Then
                    ' Wood parts take their price code from the profile question and use a fixed
                    ' series and category in place of the split values.
                    strComponentPriceCode = GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Component Parts", _
                                                    "Component Profile", True)
                    strComponentSeries = "Exterior Casing::Exterior Part"
                    strPartCategory = "Heritage Series"
                End If

                If CC_IsComponentPartsStopsOperatorCover(oFirstWindowThatIsnotOtherComponent) Then
                    ' Runs after the split and the wood-part block, so for stops and operator
                    ' covers this question's value replaces any price code set earlier.
                    strComponentPriceCode = GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Unit", _
                                "Component Part", True)
                End If
                ' The data access object is used only by the AttrPricing branch below.
                lclda = New PKDataAccess(Me.LibraryObject)
                lclSql = ""
                lclds = Nothing

                'SO-13085 - Since for configured hardware parts a formula is used for the sizes, and no sizes populate in the extended properties.
                If CC_IsStandAloneConfiguredHardwareParts(oFirstWindowThatIsnotOtherComponent) Or CC_IsStandAloneComponentPartsVinylExtrusion(oFirstWindowThatIsnotOtherComponent) Then
                    ' An empty lookup string skips the query and falls through to the no-image
                    ' default.
                    If strReturnComponentNumber <> "" Then
                        Dim lclImageTable As DataTable = Nothing
                        Dim strSql As String = ""
                        strSql = "SELECT [Image Path] FROM [Milenix_CompParts]"
                        strSql = strSql & " WHERE [Part Number] = '" & EscapeForSQL(strReturnComponentNumber) & "'"
                        ' Only the first row's Image Path is used, and a DBNull value leaves the
                        ' path empty.
                        FillAttributeDataset(strSql, lclImageTable)
                        If lclImageTable IsNot Nothing Then
                            If lclImageTable.Rows.Count > 0 Then
                                If Not IsDBNull(lclImageTable.Rows(0)("Image Path")) Then
                                    strImagePath = lclImageTable.Rows(0)("Image Path").ToString
                                End If
                            End If
                        End If
                    End If
                    ' A missing row or empty value falls back to NoImageAvailable.jpg, so this
                    ' branch always ends with a non-empty path.
                    If strImagePath = "" Then strImagePath = "NoImageAvailable.jpg"
                Else
                    If CC_IsComponentPartsOtherComponent(oFirstWindowThatIsnotOtherComponent) Then
                        ' Other components always use one fixed image, with no query.
                        strImagePath = "OtherMilenixComponent.gif"
                    Else
                        ' All four keys must match exactly, and single quotes in each are doubled.
                        ' For example, group 549 with price code, series and category from the
                        ' split string selects fldDesc rows for that combination.
                        lclSql = String.Format("SELECT fldDesc FROM AttrPricing WHERE GroupID = '{0}' and Pricecode = '{1}' and Attr1 = '{2}' and Attr2 = '{3}'", Replace(strComponentNum, "'", "''"), Replace(strComponentPriceCode, "'", "''"), Replace(strComponentSeries, "'", "''"), Replace(strPartCategory, "'", "''"))
                        lclds = lclda.ExecuteQuery(lclSql)
                        If lclds IsNot Nothing Then
                            If lclds.Tables.Count <> 0 Then
                                lcldt = lclds.Tables(0)
                                If lcldt IsNot Nothing Then
                                    ' The first row with a non-null fldDesc gives the image name,
                                    ' and the rest are ignored.
                                    For Each lclDataRow As DataRow In lcldt.Rows
                                        If lclDataRow IsNot Nothing Then
                                            If lclDataRow.Item(0) IsNot Nothing Then
                                                If lclDataRow.Item(0) IsNot DBNull.Value Then
                                                    strImagePath = CType(lclDataRow.Item(0), String)
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' If no row gives a description, NoImageAvailable.jpg is used.
                        If strImagePath = "" Then strImagePath = "NoImageAvailable.jpg"
                        ' Spring screen conversion kits always end with NoImage.jpg, even when the
                        ' query found a path.
                        If CC_IsSpringScreenConversionKit(oFirstWindowThatIsnotOtherComponent) Then strImagePath = "NoImage.jpg"
                    End If
                End If
                If strImagePath <> "" Then
                    ' The sub mull group supplies the windows whose combined extent decides where
                    ' the image goes.
                    oSMG = GetSMGFromWindow(oFirstWindowThatIsnotOtherComponent)
                    If oSMG IsNot Nothing Then
                        rdDisplayParameters = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion
                        ' -999 marks that no window has been seen yet, so the first window always
                        ' sets all four bounds.
                        intX1 = -999
                        intY1 = -999
                        intX2 = -999
                        intY2 = -999
                        ' Loops through all of the windows in the Submull group
                        For Each oW As WeltaRia.Window In oSMG.WIDs
                            If intX1 = -999 Or intX1 > oW.StartX Then
                                intX1 = oW.StartX
                            End If
                            If intY1 = -999 Or intY1 > oW.StartY Then
                                intY1 = oW.StartY
                            End If
                            If intX2 = -999 Or intX2 < oW.StartX + oW.Width Then
                                intX2 = oW.StartX + oW.Width
                            End If
                            If intY2 = -999 Or intY2 < oW.StartY + oW.Height Then
                                intY2 = oW.StartY + oW.Height
                            End If
                        Next
                        ' The box's width and height are the default size used to place the image
                        ' beside the group.
                        datX1 = intX2 - intX1
                        datY1 = intY2 - intY1
                        intImageWidth = datX1
                        intImageHeight = datY1

                        'SO-9731 - Need to be able to draw the custom stain across the entire cutsheet just like the door appearances.
                        If CC_IsStandAloneComponentPartsPaintStain(oFirstWindowThatIsnotOtherComponent) Then
                            ' Paint stain clears the window's own drawn primes and uses a fixed 50
                            ' by 50 size in place of the group extent.
                            oFirstWindowThatIsnotOtherComponent.oPC.ClearPrimes()
                            intImageWidth = 50
                            intImageHeight = 50
                            'SO-9469 - Wood drawing and pricing updates.
                        ElseIf CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) Or _
                               CC_IsStandAloneConfiguredHardwareParts(oFirstWindowThatIsnotOtherComponent) Or _
                                CC_IsStandAloneComponentPartsVinylExtrusion(oFirstWindowThatIsnotOtherComponent) Then
                            ' Wood, configured hardware and vinyl extrusion parts also clear the
                            ' window's primes and use the same fixed 50 by 50 size.
                            oFirstWindowThatIsnotOtherComponent.oPC.ClearPrimes()
                            intImageWidth = 50
                            intImageHeight = 50
                        End If
                        Dim strProfileCode As String = ""
                        ' Vinyl extrusion keeps its profile in its own question group, and all
                        ' other parts read it from "Component Parts".
                        If (CC_IsStandAloneComponentPartsVinylExtrusion(oFirstWindowThatIsnotOtherComponent) = False) Then
                            strProfileCode = GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Component Parts", _
                                   "Component Profile", True)
                        Else
                            strProfileCode = GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Vinyl Extrusion Component Parts", _
                               "Component Profile", True)
                        End If

                        strPartCategory = GetQuestionCurrentBackEndValue(oFirstWindowThatIsnotOtherComponent, "Component Parts", _
                                                                  "Part Category", True)

                        ' For interior casings a known profile replaces the earlier path with the
                        ' gif named by the profile's digits. An unknown profile keeps the path
                        ' resolved earlier.
                        If strPartCategory = "Interior Casing" Then
                            Select Case strProfileCode
                                Case "INT CASING (8802)"
                                    strImagePath = "8802.gif"
                                Case "INT CASING (8803)"
                                    strImagePath = "8803.gif"
                                Case "INT CASING (8809)"
                                    strImagePath = "8809.gif"
                                Case "INT CASING (8811)"
                                    strImagePath = "8811.gif"
                                Case "INT CASING (8815)"
                                    strImagePath = "8815.gif"
                                Case "INT CASING (8817)"
                                    strImagePath = "8817.gif"
                                Case "INT CASING (8819)"
                                    strImagePath = "8819.gif"
                                Case "INT CASING (8821)"
                                    strImagePath = "8821.gif"
                                Case "INT CASING (8825)"
                                    strImagePath = "8825.gif"
                                Case "INT CASING (8827)"
                                    strImagePath = "8827.gif"
                                Case "INT CASING (8829)"
                                    strImagePath = "8829.gif"
                                Case "INT CASING (8831)"
                                    strImagePath = "8831.gif"
                                Case "INT CASING (8833)"
                                    strImagePath = "8833.gif"
                                Case "INT CASING (8835)"
                                    strImagePath = "8835.gif"
                            End Select
                        End If

                        'SO-13085 - If the configured hardware or if the component part is a wood part need to set the image loaded with the custom function.
                        If CC_IsStandAloneConfiguredHardwareParts(oFirstWindowThatIsnotOtherComponent) Or _
                            CC_IsStandAloneComponentPartsPaintStain(oFirstWindowThatIsnotOtherComponent) Or _
                            CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) Then
                            ' For wood parts the image comes from the profile answer's help image,
                            ' with its Components folder prefix removed so that only the file name
                            ' is left.
                            If CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) Then
                                strImagePath = Replace(oFirstWindowThatIsnotOtherComponent.QuestionGroups("Component Parts").Questions("Component Profile").CurrentAnswer.HelpImage, "QA\Milenix\Images\Components\", "")
                            End If
                            strImageFile = strImagePath
                            ' The general NoImage picture is the default unless a matching file is
                            ' found in one of the local folders below.
                            strImageFile = "\\QA\Milenix\Images\General\NoImage.jpg"
                            'see if the file exists locally
                            'both questions now return the component previewimage whic is stored under QA\Milenix\Images\Components\..
                            strLocalPath = CurDir().ToString & "\Configurators\PP\Images\QA\Milenix\Images\General\NoImage.jpg"
                            ' The Parts folder is checked before the Components folder, and the
                            ' first folder that has the file supplies both the display path and
                            ' the local path.
                            If My.Computer.FileSystem.FileExists(CurDir().ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strImagePath) Then
                                strImageFile = "\\QA\Milenix\Images\Parts\" & strImagePath
                                strLocalPath = CurDir().ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strImagePath
                            ElseIf My.Computer.FileSystem.FileExists(CurDir().ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strImagePath) Then
                                strImageFile = "\\QA\Milenix\Images\Components\" & strImagePath
                                strLocalPath = CurDir().ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strImagePath
                            End If
                            ' If even the default local NoImage file is missing, no file is read
                            ' and a plain 50 by 50 square is drawn.
                            If My.Computer.FileSystem.FileExists(strLocalPath) Then

                                ' The bytes are read into memory, and the image is decoded from
                                ' that stream only to read its width and height.
                                bImage = System.IO.File.ReadAllBytes(strLocalPath)
                                Dim ms As IO.MemoryStream = New IO.MemoryStream(bImage)
                                Dim returnImage As System.Drawing.Image
                                Try
                                    ' FromStream is called without image data validation, and the
                                    ' image is disposed once its size has been read.
                                    returnImage = System.Drawing.Image.FromStream(ms, False, False)

                                    If Not returnImage Is Nothing Then
                                        intWidth = returnImage.Width
                                        intHeight = returnImage.Height
                                        returnImage.Dispose()
                                    End If
                                Finally
                                    ' The memory stream is disposed in Finally, so it is released
                                    ' even if decoding throws.
                                    If ms IsNot Nothing Then
                                        CType(ms, IDisposable).Dispose()
                                    End If

                                End Try
                                ' The shorter side stays 50 and the longer side becomes 50 times
                                ' the ratio. A 200 by 100 image gives ratio 2 and a 100 by 50
                                ' outline, and a 100 by 200 image gives a 50 by 100 outline.
                                ratio = 1
                                If intWidth > intHeight Then
                                    ratio = intWidth / intHeight

                                    ' Four lines trace a closed rectangle from the origin, up,
                                    ' across, down and back.
                                    rdDisplayParameters.AddLine(0, 0, 0, 50)

                                    rdDisplayParameters.AddLine(0, 50, 50 * ratio, 50)

                                    rdDisplayParameters.AddLine(50 * ratio, 50, 50 * ratio, 0)

                                    rdDisplayParameters.AddLine(50 * ratio, 0, 0, 0)
                                Else

                                    ' Square images also come here and get ratio 1, which gives a
                                    ' 50 by 50 outline.
                                    ratio = intHeight / intWidth
                                    rdDisplayParameters.AddLine(0, 0, 0, 50 * ratio)

                                    rdDisplayParameters.AddLine(0, 50 * ratio, 50, 50 * ratio)

                                    rdDisplayParameters.AddLine(50, 50 * ratio, 50, 0)

                                    rdDisplayParameters.AddLine(50, 0, 0, 0)

                                End If

                            Else
                                ' If no local file exists, a fixed 50 by 50 square is used with no
                                ' size taken from any image.
                                rdDisplayParameters.AddLine(0, 0, 0, 50)

                                rdDisplayParameters.AddLine(0, 50, 50, 50)

                                rdDisplayParameters.AddLine(50, 50, 50, 0)

                                rdDisplayParameters.AddLine(50, 0, 0, 0)

                            End If

                            ' The region gets the share-style path, not the local path that was
                            ' only used to measure the image.
                            rdDisplayParameters.setImage(strImageFile)
                        ElseIf Not CC_IsStandAloneComponentPartsWoodPart(oFirstWindowThatIsnotOtherComponent) Then
                            ' The outline is a square whose side is the image height, placed 5
                            ' units to the right of the group's extent. A 50 by 40 extent gives a
                            ' square from x 55 to 95 and y 0 to 40. Paint stain's fixed 50 by 50
                            ' gives x 55 to 105.
                            rdDisplayParameters.AddLine(intImageWidth + 5, 0, intImageWidth + 5, intImageHeight)
                            rdDisplayParameters.AddLine(intImageWidth + 5, intImageHeight, intImageWidth + 5 + intImageHeight, intImageHeight)
                            rdDisplayParameters.AddLine(intImageWidth + 5 + intImageHeight, intImageHeight, intImageWidth + 5 + intImageHeight, 0)
                            rdDisplayParameters.AddLine(intImageWidth + 5 + intImageHeight, 0, intImageWidth + 5, 0)
                            ' The resolved file name is taken from the Components image folder.
                            rdDisplayParameters.SetImage("\\QA\Milenix\Images\Components\" & strImagePath)

                        Else
                            rdDisplayParameters.AddLine(intImageWidth + 5, 0, intImageWidth + 5, intImageHeight)
                            rdDisplayParameters.AddLine(intImageWidth + 5, intImageHeight, intImageWidth + 5 + intImageHeight, intImageHeight)
                            rdDisplayParameters.AddLine(intImageWidth + 5 + intImageHeight, intImageHeight, intImageWidth + 5 + intImageHeight, 0)
                            rdDisplayParameters.AddLine(intImageWidth + 5 + intImageHeight, 0, intImageWidth + 5, 0)
                            rdDisplayParameters.SetImage("\\" & oFirstWindowThatIsnotOtherComponent.QuestionGroups("Component Parts").Questions("Component Profile").CurrentAnswer.HelpImage)
                        End If

                        ' Each call that reaches this point adds a new layer named "Component
                        ' Image", and no layer already present is removed here.
                        Dim oLC As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Component Image")

                        oLC.AddPrime(rdDisplayParameters)
                        SourceCommon.oPC.oLayers.Add(oLC)
                    End If
                End If
            End If
        End If
    End Sub


End Class
