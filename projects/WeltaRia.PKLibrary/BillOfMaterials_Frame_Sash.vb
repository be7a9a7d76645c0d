' Holds the custom frame and sash bill-of-materials hooks for a window order. After the common
' calculation, the event handler walks every window and each level of its multi-level BOM. For
' vinyl orders it adds jambliner parts to hung frames and rebar parts to sash or frame items of
' one series. WindowGeoBom picks a geometry BOM routine for one window by its series name.
Imports System.Drawing.Point
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.SqlClient
Imports System.Math
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash : Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the string "0" whatever window, function name or IDs it is given.
    ''' </summary>
    Public Function CustomBOMValue_Frame_Sash(ByVal oWindow As Window, ByVal FunctionName As String, ByVal PartID As Integer, ByVal AssemblyID As Integer) As String

        CustomBOMValue_Frame_Sash = "0"

    End Function
    
    ''' <summary>
    ''' Special-order flagging and finish parts run once for the whole order; the window loop then
    ''' adds parts only when the first window's series is vinyl.
    ''' </summary>
    Sub CSAfterCommonBOMCalculated_Frame_Sash(common as AVSACommon)
        'Purpose:To override the AfterCommonBOMCaculated event. The event is fired once the system is done with velox calculations so you can add custom parts here to the frame and sash.

        Dim bProcessUnit As Boolean = CC_RunBOM(common.Windows(0))

        'They will want just the sash parts on custom parts for vinyl.  the picture slider needs the frames and glass
        bProcessUnit = True


        ' bProcessUnit is set to True just above, so this block runs for every order regardless of
        ' CC_RunBOM.
        If bProcessUnit = True Then
            Dim strSeries As String
            Dim bIsVinyl As Boolean

            Dim i As Integer
            Dim bIsPicSlideUnit As Boolean = False
            Dim bDoubleHungUnit As Boolean
            Dim bIsSingleHung As Boolean
            Dim strWindowTreeName As String
            Dim tWindowTreeName As String
            Dim tProductType As String
            Dim tIsSlidingDoor As Boolean
            Dim tIsSwingingDoor As Boolean

            ' Series and vinyl status come from the first window only and are applied to every
            ' window in the loop.
            strSeries = common.Windows(0).SeriesName.ToString()
            bIsVinyl = CC_IsVinyl(common.Windows(0))

            '******Special Order Units*****
            FlagSpecialOrderUnits(common)
            AddSpecialOrderFinishParts(common)

            For i = 0 To common.Windows.Count - 1

                bIsPicSlideUnit = CC_IsPictureSlider(common.Windows(i))
                bDoubleHungUnit = CC_IsDoubleHung(common.Windows(i))
                bIsSingleHung = CC_IsSingleHung(common.Windows(i))
                tProductType = common.Windows(i).ProductType.ToString() 'cannot test for sliding door. Always product type wood casement
                strWindowTreeName = CustomString("ReturnProductTreeName", Nothing, common.Windows(i))
                tIsSlidingDoor = CC_IsSlidingDoor(common.Windows(i))
                ' This uses the raw product type, before the picture-slider or tree-name override
                ' below.
                tIsSwingingDoor = tProductType = "SwingingDoor"

                ' Picture slider wins over the tree name; otherwise a tree name such as one
                ' containing "Transom" replaces the product type with the whole tree name.
                If bIsPicSlideUnit = True Then
                    tProductType = "PictureSlider"

                ElseIf strWindowTreeName.Contains("Transom") Or strWindowTreeName.Contains("Studio") Or strWindowTreeName.Contains("Picture") Then
                    tProductType = strWindowTreeName

                End If

                If bIsVinyl = True Then
                    Dim itm2 As MultilevelBom
                    Dim j As Integer

                    ' Each j is one level of the window's multi-level BOM, and every item on that
                    ' level is checked.
                    For j = 0 To common.Windows(i).MultiLevelBOM.Count - 1
                        ' These flags depend only on the window, so every level gets the same
                        ' values.
                        Dim tIsFenTechUnit As Boolean = CC_IsFenTechUnit(common.Windows(i))
                        Dim tIsExternalVendorUnit As Boolean = CC_IsExternalVendorUnit(common.Windows(i))

                        For Each itm2 In common.Windows(i).MultiLevelBOM(j)

                            ' VB evaluates And before Or, so this reads (Jambliner and not vinyl)
                            ' or (Frame and vinyl and hung). Inside this vinyl-only block, a match
                            ' comes from items named Frame on double-hung, single-hung or "Double
                            ' Hung Bay" units.
                            If itm2.Name = "Jambliner" And bIsVinyl = False Or itm2.Name = "Frame" And bIsVinyl = True And (bDoubleHungUnit = True Or bIsSingleHung = True Or strWindowTreeName = "Double Hung Bay") Then

                                AddNewJamblinerParts(common.Windows(i), common.Windows(i).MultiLevelBOM(j), itm2)

                            End If

                            ' Contains is case-sensitive, so names like "Sash Left" or "Frame Top"
                            ' match but "sash" does not.
                            If itm2.Name.Contains("Sash") Or itm2.Name.Contains("Frame") Then

                                If strSeries <> "Forgent Series" Then
                                    ' Rebar parts are added only for this one series; the outer
                                    ' check rules out one other series first.
                                    If strSeries = "Teutonic Series" Then
                                        AddNewRebarParts_Vinyl(common.Windows(i), common, common.Windows(i).MultiLevelBOM(j), itm2)
                                    End If
                                End If

                            ElseIf itm2.Name.Contains("Screen") Or itm2.Name.Contains("Glass") Or tIsFenTechUnit = True Or tIsExternalVendorUnit = True _
                                    Or (strSeries = "Windquest Series" And tIsSlidingDoor = True) _
                                    Or (strSeries = "Latitude Series" And (tIsSwingingDoor = True Or tProductType = "Swinging Door Transom")) Then

                            End If

                        Next

                        If tIsFenTechUnit = True Or tIsExternalVendorUnit = True Or (strSeries = "Windquest Series" And tIsSlidingDoor = True) _
                           Or (strSeries = "Latitude Series" And (tIsSwingingDoor = True Or tProductType = "Swinging Door Transom")) Then

                        End If

                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The window is passed ByRef, so the chosen routine receives the caller's reference.
    ''' </summary>
    Sub WindowGeoBom(ByRef oWindow As AWindow)
        'This function is called from the geometry BOM to add sash or frame products'parts to the geoBom

        Dim bProcessUnit As Boolean = CC_IsUserOnDevServer(oWindow)

        ' Two series share the generic vinyl geometry routine.
        If oWindow.SeriesName.ToString = "Latitude Series" Or oWindow.SeriesName.ToString = "Windquest Series" Then

            VinylWindowGeoBom(oWindow)

        ElseIf oWindow.SeriesName.ToString = "Teutonic Series" Then
            ' Sliding doors, sliding-door transoms and sliding patios in this series use the same
            ' routine as the series below, not their own series' routine.
            If CC_IsFSCSlidingDoor(oWindow) = True Or CC_IsFSCSlidingDoorTransom(oWindow) = True Or CC_IsRehauSlidingPatio(oWindow) = True Then
                VinylWindowGeoBom_Forgent(oWindow)
            Else

                VinylWindowGeoBom_Teutonic(oWindow)
            End If

        ElseIf oWindow.SeriesName.ToString = "Forgent Series" Then
            VinylWindowGeoBom_Forgent(oWindow)
        Else
            ' Any series name not matched above, including an unexpected spelling, falls through
            ' to the wood routine.
            WoodWindowGeoBom(oWindow)

        End If


    End Sub

End Class
