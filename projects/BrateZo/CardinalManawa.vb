' Builds a comma-separated purchase-order export for one PO number and sends it to a vendor over
' FTP. The constructor loads configuration, and Initialize stores the PO number and data access
' and loads the user's settings; CreateFile depends on that state. CreateFile adjusts promised
' dates, then requires a security setting and a Yes answer in a dialog. It then runs a stored
' procedure and writes a header plus one line per returned row to an archive file. The file is
' passed to CommonFunctions.FTPFile only when at least one row was written. The row buffers,
' header flag and sequence counter are instance fields that CreateFile does not reset, so they
' carry over if it runs twice on the same instance.
Imports ZALDETIA.SchedulerNET

Public Class CardinalManawa
	Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    ''' <summary>
    ''' Vendor code passed both to GetArchiveFilePath, which picks the archive folder, and to
    ''' FTPFile, which picks where the file is sent.
    ''' </summary>
    Const cVendor As String = "11219"

	Dim sDir As String
	''' <summary>
	''' Set only by Initialize. It feeds the stored procedure parameter, the first column of every
	''' line, sPOSequence, ChangePromisedDates and FileName, so it stays unset until Initialize
	''' runs.
	''' </summary>
	Dim sPONumber As String


	''' <summary>
	''' Supplied by Initialize; the only thing read from it here is the current user's name, used to
	''' load security settings.
	''' </summary>
	Dim pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess

	Dim sConnection As String
	Dim sSystem As String = ""
	''' <summary>
	''' Marker removed from the NFRC number, so a database value of "N/A" is written as an empty
	''' column.
	''' </summary>
	Dim sNA As String = "N/A"

	Dim sSavedPOLineE As String = ""
	Dim sSavedPOLineW As String = ""
	''' <summary>
	''' Row counter inside one export; starts at 1 and goes up by one after each written line, so
	''' the first data row gets sequence 0001.
	''' </summary>
	Dim iPOSequence As Integer = 1
	''' <summary>
	''' PO number left-padded to 6 digits followed by the counter padded to 4. For example, PO
	''' "1234" on its third row gives "001234" &amp; "0003" = "0012340003". PadLeft never truncates,
	''' so a 7-digit PO makes the value 11 characters long.
	''' </summary>
	Dim sPOSequence As String = ""
    ''' <summary>
    ''' Makes the header line be written once, before the first data row; cleared right after the
    ''' header is written.
    ''' </summary>
    Dim bFirst As Boolean = True
    ''' <summary>
    ''' Set after the first data line is written. If the query returns no rows it stays False and
    ''' the FTP step is skipped, although an empty archive file still exists.
    ''' </summary>
    Dim bFileCreated As Boolean = False

    ''' <summary>
    ''' Numeric buffers filled by Double.TryParse. A value that does not parse leaves 0, so the
    ''' matching column is written as zero in its fixed format rather than causing an error.
    ''' </summary>
    Dim dExtLiteThickness, dIntLiteThickness, d3rdLiteThickness As Double
    Dim iShapeNumber As Integer
    Dim dShapeBase, dShapeRight, dShapeLeft, dShapeTop, dPrice, dCost As Double
    Dim dShapeS1, dShapeS2, dDropNumber As Double

    ''' <summary>
    ''' Per-row column text, overwritten on every loop pass before the line is written, so no value
    ''' leaks from one row into the next unless a field is skipped.
    ''' </summary>
    Dim sPOLine As String = ""
    Dim sOrderType As String = ""
    Dim sPurchaseDate As String = ""
    Dim sPOExpectedDate As String = ""
    Dim sLineExpectedDate As String = ""
    Dim sPrice As String = ""
    Dim sCost As String = ""
    Dim sExteriorLiteThickness As String = ""
    Dim sExteriorGlassType As String = ""
    Dim sExteriorTreatment As String = ""
    Dim sExteriorColor As String = ""
    Dim sExteriorLamiSpecialtyGlass As String = ""
    Dim sExteriorBevel As String = ""
    Dim sInteriorLiteThickness As String = ""
    Dim sInteriorLiteGlassType As String = ""
    Dim sInteriorLiteTreatment As String = ""
    Dim sInteriorLiteColor As String = ""
    Dim sInteriorLiteLamiSpecialtyGlass As String = ""
    Dim sInteriorLiteBevel As String = ""
    Dim s3rdLiteThickness As String = ""
    Dim s3rdLiteGlassType As String = ""
    Dim s3rdLiteTreatment As String = ""
    Dim s3rdLiteColor As String = ""
    Dim s3rdLiteLamiSpecialtyGlass As String = ""
    Dim s3rdLiteBevel As String = ""
    Dim sOverallThickness As String = ""
    Dim sSpacerColorType As String = ""
    Dim sNarrowMarginUnit As String = ""
    Dim sShapeNumber As String = ""
    Dim sShapeBase As String = ""
    Dim sShapeLeft As String = ""
    Dim sShapeRight As String = ""
    Dim sShapeTop As String = ""
    Dim sShapeS1 As String = ""
    Dim sShapeS2 As String = ""
    Dim sProductSequence As String = ""
    Dim sDPRating As String = ""
    Dim sBreatherTube As String = ""
    Dim sQuantity As String = ""
    Dim sWorkOrderGroup As String = ""
    Dim sPartID As String = ""
    Dim sMFGBranch As String = ""
    Dim sSequence As String = ""
    Dim sGlazingLocation As String = ""
    Dim sDropNumber As String = ""
    Dim sQuoteNumber As String = ""
    Dim sLineNumber As String = ""
    Dim sLineItemNumber As String = ""
    Dim sDrawingNumber As String = ""
    Dim sTotalOpenings As String = ""
    Dim sGridCode As String = ""
    Dim sGridColor As String = ""
    Dim sOverlayBarDimension As String = ""
    Dim sOpeningsWide As String = ""
    Dim sOpeningsHigh As String = ""
    Dim sGridPattern As String = ""
    Dim sBumpOns As String = ""
    Dim sPreserve As String = ""
    Dim sPreserveExteriorCutback As String = ""
    Dim sPreserveInteriorCutback As String = ""
    Dim sExteriorScoringWidth As String = ""
    Dim sInteriorScoringWidth As String = ""
    Dim sNFRCData As String = ""
    Dim sReworkCode As String = ""
    Dim sNFRC_SalesOrderLine As String = ""
    Dim sAssemblySequenceNumber As String = ""
    Dim sGasMixture As String = ""
    Dim sGrillPlacement As String = ""
    Dim sLogoData As String = ""
    ''' <summary>
    ''' sOpen, sLitePos and sFiller are never assigned in this class, so their columns (and the four
    ''' trailing filler columns) are always written empty.
    ''' </summary>
    Dim sOpen As String = ""
    Dim sLitePos As String = ""
    Dim sFiller As String = ""


    ''' <summary>
    ''' Runs the whole export. It updates dates, checks permission, asks the user to confirm, names
    ''' the files, streams rows from the stored procedure into the archive file and finally uploads
    ''' it. Every early Return happens before any file is created.
    ''' </summary>
    Public Sub CreateFile(FileName As String) Implements IPuchaseOrderIntegrationFile.CreateFile
        Dim frmPopUp As New frmPopUp

        ' Runs before the permission check and the dialog, so promised dates are changed even when
        ' the user lacks permission or later cancels.
        CommonFunctions.ChangePromisedDates(sPONumber)

        ' The user may continue only if the key exists and its value parses as True. A missing
        ' key, or a value that Boolean.TryParse rejects (which leaves canUse False), ends the
        ' export silently.
        If CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse") Then
            Dim canUse As Boolean
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower(), canUse)
            If Not canUse Then Return
        Else
            Return
        End If

        ' Only Yes continues. Cancel returns at once, and any other result, such as No, is caught
        ' by the second test below. The form is disposed as soon as the result has been read.
        Dim result As DialogResult = frmPopUp.ShowDialog()
        frmPopUp.Dispose()
        If result = DialogResult.Cancel Then Return

        If result <> DialogResult.Yes Then Return


        ' Set the Archive file name
        CommonFunctions.GetFileNames(FileName, ".txt")

        ' Create archive file based on a record for record from the view
        Dim ArchiveFile As New System.IO.StreamWriter(System.IO.Path.Combine(CommonFunctions.GetArchiveFilePath(cVendor), CommonFunctions.sArchiveFileName))

        ' New SQL Connection
        Dim SQLConn As New System.Data.SqlClient.SqlConnection(CommonFunctions.getMilenixConnectionString)
        ' Created before the Try so the Finally block can close the connection and archive file
        ' whatever happens inside.
        Dim SQLComm As New SqlClient.SqlCommand
        ' Starts as Nothing so Finally can tell whether ExecuteReader was reached before closing
        ' the reader.
        Dim dr As SqlClient.SqlDataReader = Nothing

        ' Any exception from opening, querying or writing passes through Finally, which closes the
        ' reader, connection and archive file. The exception then propagates, so the FTP step
        ' after End Try is not reached.
        Try
        ' Open the SQL Connection
        SQLConn.Open()

        ' The stored procedure returns one row per output line, with all the column names read
        ' below; a missing column name makes the indexer throw inside the loop.
        SQLComm.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
        SQLComm.CommandType = CommandType.StoredProcedure
        ' Allows the procedure up to 300 seconds instead of the default 30-second command timeout.
        SQLComm.CommandTimeout = 300


        SQLComm.Connection = SQLConn

        ' The PO number is passed as text, exactly as given to Initialize.
        SQLComm.Parameters.AddWithValue("@PONumber", sPONumber)

        ' A ReturnValue parameter receives the procedure's integer return code; ADO.NET fills it
        ' only after the reader is closed, and the empty string just seeds the parameter.
        SQLComm.Parameters.AddWithValue("Results", "")
        SQLComm.Parameters("Results").Direction = ParameterDirection.ReturnValue

        ' Rows are read forward one at a time, so each line is written as soon as its row arrives.
        dr = SQLComm.ExecuteReader

        Do While dr.Read
            'check if this is the first record for the Header
            If bFirst Then
                ' If first record write header record
                ArchiveFile.WriteLine("PONUMBER,POLINE,ORDERTYPE,PODATE,REQSHIPDATE,REQUESTEDDATE,PRICE,EXTERIOR LITE THICKNESS,EXTERIOR GLASS TYPE,EXT TREATMENT,EXT COLOR,EXT LAMI / SPECIALTY GLASS,EXT V - GROOVE DATA,EXT BEVEL DATA,2ND LITE THICKNESS,2ND LITE GLASS TYPE,2ND LITE TREATMENT,2ND LITE COLOR,2ND LITE LAMI/SPECIALTY GLASS,2ND LITE V-GROOVE DATA,2ND LITE BEVEL DATA,3RD LITE THICKNESS,3RD LITE GLASS TYPE,3RD LITE TREATMENT,3RD LITE COLOR,3RD LITE LAMI/SPECIALTY GLASS,3RD LITE V-GROOVE DATA,3RD LITE BEVEL DATA,V-GROOVE OR BEVEL DRAWING,OVERALL THICKNESS,SPACER COLOR/TYPE,NARROW MARGIN UNIT,SHAPENUMBER,SHAPEBASE,SHAPELEFT,SHAPERIGHT,SHAPETOP,SHAPES1,SHAPES2,LOGO DATA,PRODUCT LINE,NFRC DATA,DP RATING,BREATHER TUBE,QTY,TAG OR MANUFACTURING #,SPECIFIC IG LABEL REQUIREMENTS,OPEN,GAS MIXTURE,CUSTNBR,CUSTPARTNBR,W / C,CELL,PRIORITY,SALES ORDER,SALES ORDER LINE#,GLASS SEQUENCING DATA,LITEPOS,IGDRAWING,# OPENINGS FOR DRAWING,GRIDCODE OR TYPE,GRIDCOLOR,OVERLARY BAR DIMENSION,OPENWIDE,OPENHIGH,GRIDPATTERN OR STYLE,BUMP ONS # OF,PRESERVE Y / N,PRESERVE EXTCUTBACK,PRESERVE INTCUTBACK,SCORING EXT DIMENSION,SCORING INTERIOR DIMENSION,GRILL PLACEMENT VERTICAL BAR 1,GRILL PLACEMENT VERTICAL BAR 2,GRILL PLACEMENT VERTICAL BAR 3,GRILL PLACEMENT VERTICAL BAR 4,GRILL PLACEMENT VERTICAL BAR 5,GRILL PLACEMENT VERTICAL BAR 6,GRILL PLACEMENT VERTICAL BAR 7,GRILL PLACEMENT VERTICAL BAR 8,GRILL PLACEMENT VERTICAL BAR 9,GRILL PLACEMENT VERTICAL BAR 10,GRILL PLACEMENT VERTICAL BAR 11,GRILL PLACEMENT VERTICAL BAR 12,GRILL PLACEMENT VERTICAL BAR 13,GRILL PLACEMENT VERTICAL BAR 14,GRILL PLACEMENT VERTICAL BAR 15,GRILL PLACEMENT VERTICAL BAR 16,GRILL PLACEMENT VERTICAL BAR 17,GRILL PLACEMENT VERTICAL BAR 18,GRILL PLACEMENT VERTICAL BAR 19,GRILL PLACEMENT VERTICAL BAR 20,GRILL PLACEMENT HORIZONTAL BAR 1,GRILL PLACEMENT HORIZONTAL BAR 2,GRILL PLACEMENT HORIZONTAL BAR 3,GRILL PLACEMENT HORIZONTAL BAR 4,GRILL PLACEMENT HORIZONTAL BAR 5,GRILL PLACEMENT HORIZONTAL BAR 6,GRILL PLACEMENT HORIZONTAL BAR 7,GRILL PLACEMENT HORIZONTAL BAR 8,GRILL PLACEMENT HORIZONTAL BAR 9,GRILL PLACEMENT HORIZONTAL BAR 10,GRILL PLACEMENT HORIZONTAL BAR 11,GRILL PLACEMENT HORIZONTAL BAR 12,GRILL PLACEMENT HORIZONTAL BAR 13,GRILL PLACEMENT HORIZONTAL BAR 14,GRILL PLACEMENT HORIZONTAL BAR 15,GRILL PLACEMENT HORIZONTAL BAR 16,GRILL PLACEMENT HORIZONTAL BAR 17,GRILL PLACEMENT HORIZONTAL BAR 18,GRILL PLACEMENT HORIZONTAL BAR 19,GRILL PLACEMENT HORIZONTAL BAR 20,REWORK CODE,ETCHING")
                bFirst = False
            End If

            'clean the data. I am sure there is a better way but for now:
            'Replace $ Sign with blank
            Double.TryParse(dr("EDI Price").ToString.Replace("$", ""), dPrice)
            ' Price has "$" removed before parsing, while the other numbers are parsed as they
            ' come. Parsing uses the current culture, so decimal separators follow the machine's
            ' settings.
            Double.TryParse(dr("Cost").ToString, dCost)
            Double.TryParse(dr("EDI Exterior Lite Thickness").ToString, dExtLiteThickness)
            Double.TryParse(dr("EDI Interior Lite Thickness").ToString, dIntLiteThickness)
            Double.TryParse(dr("EDI 3rd Lite Thickness").ToString, d3rdLiteThickness)
            Double.TryParse(dr("EDI Shape Left").ToString, dShapeLeft)
            Double.TryParse(dr("EDI Shape Right").ToString, dShapeRight)
            Double.TryParse(dr("EDI Shape S1").ToString, dShapeS1)
            Double.TryParse(dr("EDI Shape S2").ToString, dShapeS2)
            Double.TryParse(dr("EDI Shape Top").ToString, dShapeTop)
            Double.TryParse(dr("Drop_Number").ToString, dDropNumber)
            ' "######0.000" keeps at least one integer digit and exactly three decimals: 12.5
            ' gives "12.500" and a failed parse gives "0.000". The PRICE column of the output line
            ' takes sCost, formatted the same way.
            sPrice = dPrice.ToString("######0.000")
            sCost = dCost.ToString("######0.000")
            sExteriorLiteThickness = dExtLiteThickness.ToString("#####0.000")
            sInteriorLiteThickness = dIntLiteThickness.ToString("#####0.000")
            s3rdLiteThickness = d3rdLiteThickness.ToString("#####0.000")
            ' Shape dimensions use four decimals: 3.25 gives "3.2500". The shape base is not
            ' parsed and is copied as raw text further down.
            sShapeLeft = dShapeLeft.ToString("####0.0000")
            sShapeRight = dShapeRight.ToString("####0.0000")
            sShapeTop = dShapeTop.ToString("####0.0000")
            sShapeS1 = dShapeS1.ToString("####0.0000")
            sShapeS2 = dShapeS2.ToString("####0.0000")
            ' The four zeros before the point force at least four integer digits: 5 gives
            ' "0005.000" and 0 gives "0000.000".
            sDropNumber = dDropNumber.ToString("###0000.000")
            ' Text columns use ToString, so a database NULL (DBNull) becomes an empty string
            ' rather than throwing.
            sPOLine = dr("PO_Line_Number").ToString
            sOrderType = dr("EDI Order Type").ToString
            sPurchaseDate = dr("Purchase_Date").ToString
            sPOExpectedDate = dr("PO_Expected_Date").ToString
            sLineExpectedDate = dr("Line_Expected_Date").ToString
            sExteriorGlassType = dr("EDI Exterior Glass Type").ToString
            sExteriorTreatment = dr("EDI Exterior Treatment").ToString
            sExteriorColor = dr("EDI Exterior Color").ToString
            sExteriorLamiSpecialtyGlass = dr("EDI Exterior Lami/Specialty Glass").ToString
            sExteriorBevel = dr("EDI Exterior Bevel").ToString
            sInteriorLiteGlassType = dr("EDI Interior Lite Glass Type").ToString
            sInteriorLiteTreatment = dr("EDI Interior Lite Treatment").ToString
            sInteriorLiteColor = dr("EDI Interior Lite Color").ToString
            sInteriorLiteLamiSpecialtyGlass = dr("EDI Interior Lite Lami/Specialty Glass").ToString
            sInteriorLiteBevel = dr("EDI Interior Lite Bevel").ToString
            s3rdLiteGlassType = dr("EDI 3rd Lite Glass Type").ToString
            s3rdLiteTreatment = dr("EDI 3rd Lite Treatment").ToString
            s3rdLiteColor = dr("EDI 3rd Lite Color").ToString
            s3rdLiteLamiSpecialtyGlass = dr("EDI 3rd Lite Lami/Specialty Glass").ToString
            s3rdLiteBevel = dr("EDI 3rd Lite Bevel").ToString
            sOverallThickness = dr("EDI Overall Thickness").ToString
            sSpacerColorType = dr("EDI Spacer Color/Type").ToString
            sNarrowMarginUnit = dr("EDI Narrow Margin Unit").ToString
            sShapeNumber = dr("EDI Shape Number").ToString
            sShapeBase = dr("EDI Shape Base").ToString
            sProductSequence = dr("EDI_Product_Sequence").ToString
            sDPRating = dr("EDI DP Rating").ToString
            sBreatherTube = dr("EDI Breather Tube").ToString
            sQuantity = dr("Quantity").ToString
            sWorkOrderGroup = dr("WorkOrder_Group").ToString
            sPartID = dr("PartID").ToString
            sMFGBranch = dr("MFGBranch").ToString
            sGlazingLocation = dr("EDI Glazing Location").ToString
            sSequence = dr("Sequence").ToString
            sAssemblySequenceNumber = dr("Assembly_Instance_Number").ToString

            sQuoteNumber = dr("Quote_Number").ToString
            ' Pads the line number to three digits, e.g. "7" gives "007" while "1234" is left
            ' unchanged. It is later joined with the line item number as "007-2" in a single
            ' column.
            sLineNumber = dr("Line_Number").ToString.PadLeft(3, "0")
            sLineItemNumber = dr("Line_Item_Number").ToString
            sDrawingNumber = dr("EDI Drawing Number").ToString
            sTotalOpenings = dr("EDI Total Openings").ToString
            sGridCode = dr("EDI Grid Code").ToString
            sGridColor = dr("EDI Grid Color").ToString
            sOverlayBarDimension = dr("EDI Overlay Bar Dimension").ToString
            sOpeningsWide = dr("EDI Openings Wide").ToString
            sOpeningsHigh = dr("EDI Openings High").ToString
            sGridPattern = dr("EDI Grid Pattern").ToString
            sBumpOns = dr("EDI Bump Ons").ToString
            sPreserve = dr("EDI Preserve").ToString
            sPreserveExteriorCutback = dr("EDI Preserve Exterior Cutback").ToString
            sPreserveInteriorCutback = dr("EDI Preserve Interior Cutback").ToString
            sExteriorScoringWidth = dr("EDI Exterior Scoring Width").ToString
            sInteriorScoringWidth = dr("EDI Interior Scoring Width").ToString
            ' Replace removes "N/A" wherever it appears in the value, not only when it is the
            ' whole value.
            sNFRCData = dr("NFRC_CPD_Number").ToString.Replace(sNA, "")
            sReworkCode = dr("Rework_Code").ToString
            sNFRC_SalesOrderLine = dr("EDI Sales Order Line").ToString
            sLogoData = dr("EDI Logo").ToString

            ' A breather tube of "NO" in any letter case selects Argon. Every other value,
            ' including empty, selects Air.
            If sBreatherTube.ToUpper = "NO" Then
                sGasMixture = "Argon"
            Else
                sGasMixture = "Air"
            End If

            ' Built from the counter before it is incremented, so the line written below carries
            ' this row's sequence.
            sPOSequence = sPONumber.PadLeft(6, "0") & iPOSequence.ToString.PadLeft(4, "0")

            ArchiveFile.WriteLine(sPONumber & "," &
                        sPOLine & "," & 'sPOLine is from PO_Line_Number which seems to be in the wrong order per line item
                        sOrderType & "," &
                        sPurchaseDate & "," & '***this is the purchase order created date not expected date. My understanding is that the Created Date of the PO is the PO Date
                        sPOExpectedDate & "," &
                        sLineExpectedDate & "," &
                        sCost & "," & '***Delivered to us $0.00 on customer orders but there is a hidden field = cost. Send 3 digits
                        sExteriorLiteThickness & "," &
                        sExteriorGlassType & "," &
                        sExteriorTreatment & "," &
                        sExteriorColor & "," &
                        sExteriorLamiSpecialtyGlass & "," &
                                "," & '***always empty
                        sExteriorBevel & "," &
                        sInteriorLiteThickness & "," &
                        sInteriorLiteGlassType & "," &
                        sInteriorLiteTreatment & "," &
                        sInteriorLiteColor & "," &
                        sInteriorLiteLamiSpecialtyGlass & "," &
                                "," & '***always empty
                        sInteriorLiteBevel & "," &
                        s3rdLiteThickness & "," &
                        s3rdLiteGlassType & "," &
                        s3rdLiteTreatment & "," &
                        s3rdLiteColor & "," &
                        s3rdLiteLamiSpecialtyGlass & "," &
                                "," & '***always left empty
                        s3rdLiteBevel & "," &
                                "," & '***empty column
                        sOverallThickness & "," &
                        sSpacerColorType & "," &
                        sNarrowMarginUnit & "," &
                        sShapeNumber & "," &
                        sShapeBase & "," & '*** this is inches
                        sShapeLeft & "," & '*** this is inches
                        sShapeRight & "," & '*** this is inches
                        sShapeTop & "," & '*** this is inches
                        sShapeS1 & "," & '*** this is inches
                        sShapeS2 & "," & '*** this is inches
                        sLogoData & "," &
                        sProductSequence & "," &
                        sNFRCData & "," & '***  NFRC Data Number / certifications / Data number
                        sDPRating & "," &
                        sBreatherTube & "," & '*** whether breather tube is used for product or not (argon)
                        sQuantity & "," & '***Quantity of Product
                        sWorkOrderGroup & "," &
                        sPartID & "," &
                        sOpen & "," &
                        sGasMixture & "," & '*** gas mixture Air or Argon
                        sMFGBranch & "," &
                        sSequence & "," &
                        sGlazingLocation & "," & '*** glazing location
                        sProductSequence & "," &
                        sDropNumber & "," & '*** usually 000.000
                        sQuoteNumber & "," &
                        sLineNumber & "-" & sLineItemNumber & "," &
                        sPOSequence & "," &
                        sLitePos & "," & '*** lite position
                        sDrawingNumber & "," & '*** Shape drawing
                        sTotalOpenings & "," &
                        sGridCode & "," &
                        sGridColor & "," &
                        sOverlayBarDimension & "," &
                        sOpeningsWide & "," &
                        sOpeningsHigh & "," &
                        sGridPattern & "," &
                        sBumpOns & "," &
                        sPreserve & "," &
                        sPreserveExteriorCutback & "," &
                        sPreserveInteriorCutback & "," &
                        sExteriorScoringWidth & "," &
                        sInteriorScoringWidth & "," &
                        dr("EDI Grid Vertical Placement 1").ToString & "," &
                        dr("EDI Grid Vertical Placement 2").ToString & "," &
                        dr("EDI Grid Vertical Placement 3").ToString & "," &
                        dr("EDI Grid Vertical Placement 4").ToString & "," &
                        dr("EDI Grid Vertical Placement 5").ToString & "," &
                        dr("EDI Grid Vertical Placement 6").ToString & "," &
                        dr("EDI Grid Vertical Placement 7").ToString & "," &
                        dr("EDI Grid Vertical Placement 8").ToString & "," &
                        dr("EDI Grid Vertical Placement 9").ToString & "," &
                        dr("EDI Grid Vertical Placement 10").ToString & "," &
                        dr("EDI Grid Vertical Placement 11").ToString & "," &
                        dr("EDI Grid Vertical Placement 12").ToString & "," &
                        dr("EDI Grid Vertical Placement 13").ToString & "," &
                        dr("EDI Grid Vertical Placement 14").ToString & "," &
                        dr("EDI Grid Vertical Placement 15").ToString & "," &
                        dr("EDI Grid Vertical Placement 16").ToString & "," &
                        dr("EDI Grid Vertical Placement 17").ToString & "," &
                        dr("EDI Grid Vertical Placement 18").ToString & "," &
                        dr("EDI Grid Vertical Placement 19").ToString & "," &
                        dr("EDI Grid Vertical Placement 20").ToString & "," &
                        dr("EDI Grid Horizontal Placement 1").ToString & "," &
                        dr("EDI Grid Horizontal Placement 2").ToString & "," &
                        dr("EDI Grid Horizontal Placement 3").ToString & "," &
                        dr("EDI Grid Horizontal Placement 4").ToString & "," &
                        dr("EDI Grid Horizontal Placement 5").ToString & "," &
                        dr("EDI Grid Horizontal Placement 6").ToString & "," &
                        dr("EDI Grid Horizontal Placement 7").ToString & "," &
                        dr("EDI Grid Horizontal Placement 8").ToString & "," &
                        dr("EDI Grid Horizontal Placement 9").ToString & "," &
                        dr("EDI Grid Horizontal Placement 10").ToString & "," &
                        dr("EDI Grid Horizontal Placement 11").ToString & "," &
                        dr("EDI Grid Horizontal Placement 12").ToString & "," &
                        dr("EDI Grid Horizontal Placement 13").ToString & "," &
                        dr("EDI Grid Horizontal Placement 14").ToString & "," &
                        dr("EDI Grid Horizontal Placement 15").ToString & "," &
                        dr("EDI Grid Horizontal Placement 16").ToString & "," &
                        dr("EDI Grid Horizontal Placement 17").ToString & "," &
                        dr("EDI Grid Horizontal Placement 18").ToString & "," &
                        dr("EDI Grid Horizontal Placement 19").ToString & "," &
                        dr("EDI Grid Horizontal Placement 20").ToString & "," &
                        sReworkCode & "," &
                        sNFRC_SalesOrderLine & "," &
                        sFiller & "," &
                        sFiller & "," &
                        sFiller & "," &
                        sFiller & "")

            ' Marks that at least one data line exists, which later permits the upload.
            bFileCreated = True

            ' Increment the po sequence by 1
            iPOSequence += 1

        Loop
        Finally
        ' Close the SQL Connection
        If dr IsNot Nothing Then dr.Close()
        ' The connection is closed after the reader, because the reader holds the connection open
        ' while it is in use.
        SQLConn.Close()

        ' Close the Archive file
        ArchiveFile.Close()
        End Try

        ' Uploads the archive file under the vendor file name; both names were set earlier by
        ' GetFileNames. It runs only after the archive file was closed in Finally, so the upload
        ' sees the full contents.
        If bFileCreated = True Then
            ' FTP the file to the vendor
            CommonFunctions.FTPFile(cVendor, CommonFunctions.sArchiveFileName, CommonFunctions.sVendorFileName, False)
        End If
    End Sub

    ''' <summary>
    ''' Always returns True; nothing is checked before the caller goes on to CreateFile.
    ''' </summary>
    Public Function DataExists() As Boolean Implements IPuchaseOrderIntegrationFile.DataExists
        Return True
    End Function

    ''' <summary>
    ''' Base name for the export, e.g. PO "1234" gives "PO1234". CreateFile passes it to
    ''' GetFileNames with a ".txt" extension. Before Initialize runs, the result is just "PO".
    ''' </summary>
    Public Function FileName() As String Implements IPuchaseOrderIntegrationFile.FileName
        Return "PO" & sPONumber
    End Function

    ''' <summary>
    ''' Stores the context that CreateFile needs and loads the current user's settings. These
    ''' settings include securitySettings, which CreateFile checks for BrateZo_CanUse, so this call
    ''' must come first.
    ''' </summary>
    Public Sub Initialize(dataAccess As BaseDataAccess, PONumber As String, sDirectory As String) Implements IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory

        'get user security
        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

    ''' <summary>
    ''' Loads the shared configuration when the instance is created, before Initialize or CreateFile
    ''' use CommonFunctions.
    ''' </summary>
    Public Sub New ()
        CommonFunctions.loadConfig()
    End Sub

End Class
