' Works out the thickness, the head, sill and side offsets, and the two corner joint types for one
' exterior casing or accessory piece of a mulled window group, and returns them in a CompSettings.
' The first window and its sub-mull group supply the wall series, the casing selection and three
' derived values: a door flag, a control drip-cap offset and a mull drip-cap allowance built from
' vertical mulls that start at Y = 0. These feed a nested lookup on orientation, casing type and
' series that sets a thickness value, four offsets and two joint names. Finally the thickness goes
' into the field for the requested side, and the joint names are mapped onto ConstructionType
' values.
Option Strict Off
Option Explicit On
Imports WeltaRia
Imports WeltaRia.PKLibrary.VSA_Common
Imports WeltaRia.PKLibrary.CC_Common
Imports WeltaRia.PKLibrary.CC_Common.CC_ProductFormulas
Imports WeltaRia.PKLibrary.CC_Common.CC_Calculations
Imports ZALDETIA.DataProcessing.PKRapid
Imports ZALDETIA.DataProcessing.PKRapid.Calculations
Imports ZALDETIA.DataProcessing.PKRapid.Calculations.MetalFormulas
Imports ZALDETIA.DataProcessing.PKRapid.Calculations.VinylFormulas

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Get Accessory Part Offsets"

    ''' <summary>
    ''' Gets the accessory part sizes and offsets for exterior casing and accessory parts.
    ''' </summary>
    Private Function VinylGetExteriorAccessoryPartOffsets(ByVal Common As WeltaRia.VSACommon, ByVal strOrientaion As String, ByVal strCasingType As String) As CompSettings
        ' The group is found from the first window only, so Common.Windows must hold at least one
        ' window. The door and drip-cap loops below then test every window in this group, and the
        ' mull loop tests every mull in it.
        Dim objSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' Each branch writes only the fields it touches. Any offset, thickness or joint that a
        ' branch leaves alone keeps the value a new CompSettings starts with, and the thickness
        ' fields of the other three sides are never set here.
        Dim compSetReturnSettings As New CompSettings 'component settings offset values that get set at the end of this function

        ' Although the name starts with dbl, this is a Single, so every thickness below is held at
        ' single precision. It stays 0 when no branch matches the orientation, casing type and
        ' series, and that 0 is what reaches the side's thickness field.
        Dim dblReturn As Single 'the calculated offset value
        ' This copy of the series name can be remapped to the Forgent name for Teutonic sliding
        ' doors before any lookup uses it. The control drip-cap check further down reads
        ' SeriesName straight from the window instead.
        Dim strCasingSeries As String = Common.Windows(0).SeriesName 'the wall series name
        ' Holds the answer to the Exterior Casing/Accessories question. It is only consulted in
        ' the two Brickmold Support cases, where it picks between the 2" Brickmould and 3 1/2"
        ' Flat Casing numbers.
        Dim strPartMeasurementHelper As String 'a helper variable used for the part measurement switch statement
        ' Both joints start as Miter. Any case that never sets them, such as 2 1/8" Brickmould or
        ' Insert Strip, therefore ends with mitred head and sill joints.
        Dim strHeadJoint As String = "Miter" 'the type of construction joint to use for the accessory part in the head
        Dim strSillJoint As String = "Miter" 'the type of construction joint to use for the accessory part in the sill

        '/// Sliding doors in the Teutonic Series use the Forgent Series offsets
        Dim blnDoorUnit As Boolean = False
        ' Only the first window decides whether the group is handled as a sliding door.
        Dim blnSlidingDoor As Boolean = CC_IsSlidingDoor(Common.Windows(0))
        ' After this remap, the Teutonic cases in the lookup below are reached only by units that
        ' are not sliding doors. A Teutonic sliding door takes the Forgent numbers, including the
        ' 2.0 variants when CC_IsForgent2_0 is true for the first window.
        If strCasingSeries = "Teutonic Series" Then
            If blnSlidingDoor Then
                strCasingSeries = "Forgent Series"
            End If
        End If
        '/// Get the exterior casing/accessory selection used for the part measurement
        strPartMeasurementHelper = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        '/// Determine if the group contains a door unit
        For Each win As AWindow In objSMG.WIDs
            ' The product tree name is fetched for every window in the group. A single door
            ' anywhere in the group sets the flag, and nothing clears it again once it is set.
            Dim strProductTree As String = CustomString("ReturnProductTreeName", Nothing, win)
            ' Only these three exact tree names count as doors, and sliding doors are detected
            ' separately above. The flag is read in just one place: the Teutonic J Channel side
            ' pieces.
            If strProductTree = "Swinging Door" Or strProductTree = "Entrance Door" Or strProductTree = "Tilt-Slide Door" Then
                blnDoorUnit = True
            End If
        Next win

        '/// Determine what the current Casing/Accessory Installation is for the Drip Cap option
        Dim dblctrDripCapOffset As Single = 0 'the control dripcap offset for the casing
        ' Holds the answer for the group as a whole: it becomes True if any window in the group
        ' needs vinyl drip cap.
        Dim blnDripCapNeeded As Boolean = False
        For Each win As AWindow In objSMG.WIDs
            If CC_IsVinylDripCapNeeded(win) Then
                blnDripCapNeeded = True
            End If
        Next win
        ' The control offset set here is only ever added to HeadO in the LeftSide/RightSide
        ' branch. Sill and head pieces use the mull allowance instead.
        If blnDripCapNeeded Then '/// If Dripcap is required, adjust the ctrdrip parts size accordingly
            ' This test uses the first window's own series rather than strCasingSeries, so the
            ' Teutonic-to-Forgent remap has no effect on it. Any series other than Latitude or
            ' Windquest leaves the offset at 0 even when drip cap is needed.
            If Common.Windows(0).SeriesName = "Latitude Series" Then
                dblctrDripCapOffset = 0.25
            End If
            ' Example: a Windquest group that needs drip cap, with a 2" Brickmould side piece,
            ' gets HeadO = 1.625 + 0.375 = 2.0.
            If Common.Windows(0).SeriesName = "Windquest Series" Then
                dblctrDripCapOffset = 0.375
            End If
        End If
        '/// Determine what the current Casing/Accessory Installation is for the Drip Cap option
        Dim dblmullDripCapOffset As Single = 0 'the mullion drip cap offset for the casing
        ' Each vertical mull with StartY 0 adds 0.03125, but only when strCasingSeries is
        ' Latitude. Horizontal mulls, vertical mulls that start elsewhere, and every other series
        ' leave the allowance at 0.
        For Each plMull As Mull In objSMG.Mulls
            If plMull.StartY = 0 And plMull.MullOrientation = MullOrientations.Vertical Then
                If strCasingSeries = "Latitude Series" Then
                    ' Example: a Latitude group with three such mulls gets 3 × 0.03125 = 0.09375.
                    ' Its 2" Brickmould sill piece then has HeadO and both side offsets of 1.8125
                    ' + 0.09375 = 1.90625.
                    dblmullDripCapOffset += 0.03125
                End If
            End If
        Next plMull
        '/// Determine if wall series is Forgent 2.0
        Dim blnForgent2_0Series As Boolean = False
        ' The 2.0 flag is read only inside Forgent branches, where it picks between paired
        ' constants such as 1.796625 and 1.781. It is taken from the first window whether or not
        ' the series was remapped.
        If CC_IsForgent2_0(Common.Windows(0)) Then blnForgent2_0Series = True

        '/// Get the existing casing and accessory parts type in the Casing/Accessary Installation Product Tree
        Select Case strOrientaion
            ' In the sill branch SillO is 0 in nearly every case, while the head and side offsets
            ' carry the casing width plus the mull allowance; Baltimore Brickmould is the only
            ' case that gives SillO a nonzero value. There is no Brickmold Support case here, so
            ' that type ends with thickness 0 and Miter joints.
            Case "Sill"
                Select Case strCasingType
                    ' Only Latitude, Windquest and Forgent are listed for 2" Brickmould. A
                    ' non-sliding Teutonic unit matches none of them, so its thickness stays 0 and
                    ' its offsets are untouched, while the Miter joints below are still assigned.
                    Case "2"" Brickmould"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                compSetReturnSettings.SillO = 0
                                ' Example: a Latitude group with no qualifying mulls gets HeadO
                                ' 1.8125. One vertical mull at StartY 0 raises it to 1.84375.
                                compSetReturnSettings.HeadO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.8125 + dblmullDripCapOffset
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.625 + dblmullDripCapOffset
                            ' Forgent here covers native Forgent walls as well as remapped
                            ' Teutonic sliding doors. Leaving out the mull allowance changes
                            ' nothing, because that allowance can only be nonzero for Latitude.
                            Case "Forgent Series"
                                dblReturn = 1.989
                                compSetReturnSettings.SillO = 0
                                ' Forgent 2.0 uses 1.796625 for the head and both side offsets,
                                ' and older Forgent uses 1.781. The 1.989 thickness is the same
                                ' either way.
                                If blnForgent2_0Series Then
                                    compSetReturnSettings.HeadO = 1.796625
                                    compSetReturnSettings.LeftSideO = 1.796625
                                    compSetReturnSettings.RightSideO = 1.796625
                                Else
                                    compSetReturnSettings.HeadO = 1.781
                                    compSetReturnSettings.LeftSideO = 1.781
                                    compSetReturnSettings.RightSideO = 1.781
                                End If
                        End Select
                        ' These joint assignments sit after the series Select, so they apply even
                        ' when no series case matched.
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' In the nosing variant, Latitude keeps the 1.8125 thickness but lowers its
                    ' offsets to 1.6875, while Windquest matches the plain 2" numbers. For every
                    ' series both joints become LapSillThrough.
                    Case "2"" Brickmould w/Standard Sill Nosing"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.6875 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 1.6875 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.6875 + dblmullDripCapOffset
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.625 + dblmullDripCapOffset
                            ' Forgent with nosing takes a 1.248 thickness and sets HeadO to 0,
                            ' unlike the plain 2" Forgent case. Only the side offsets depend on
                            ' the 2.0 flag.
                            Case "Forgent Series"
                                dblReturn = 1.248
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0
                                If blnForgent2_0Series Then
                                    compSetReturnSettings.LeftSideO = 1.796625
                                    compSetReturnSettings.RightSideO = 1.796625
                                Else
                                    compSetReturnSettings.LeftSideO = 1.781
                                    compSetReturnSettings.RightSideO = 1.781
                                End If
                        End Select
                        ' These strings become ConstructionType.LapSillThrough for both RectHead
                        ' and RectSill at the end.
                        strHeadJoint = "LapSillThrough"
                        strSillJoint = "LapSillThrough"
                    ' The 2 1/8" Brickmould, Insert Strip and 2 1/8" nosing cases ignore the
                    ' series entirely and never set the joint strings. Every series therefore gets
                    ' the same numbers, with Miter head and sill joints.
                    Case "2 1/8"" Brickmould"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9688 + dblmullDripCapOffset
                    ' Insert Strip carries exactly the same numbers as 2 1/8" Brickmould here, and
                    ' in the side and head branches as well.
                    Case "Insert Strip"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9688 + dblmullDripCapOffset
                    ' The thickness is 1.9414 for this casing on sill and head pieces, whereas the
                    ' side branch uses 0.9685 for both thickness and offsets.
                    Case "2 1/8"" Brickmould w/Standard Sill Nosing"
                        dblReturn = 1.9414
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 1.9414 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.9414 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9414 + dblmullDripCapOffset
                    ' Because two casing names share this case, 3 1/2" Brickmould and 3 1/2" Flat
                    ' Casing always produce identical sill settings.
                    Case "3 1/2"" Brickmould", "3 1/2"" Flat Casing"
                        ' Every series except Forgent lands in this branch, Teutonic included. So
                        ' here, unlike the 2" cases, a non-sliding Teutonic unit does receive
                        ' values.
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.LeftSideO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.RightSideO = 3.40625 + dblmullDripCapOffset
                        Else
                            ' Forgent takes a 3.5 thickness and a zero head offset. Its side
                            ' offsets are 3.296875 for Forgent 2.0 and 3.3125 otherwise.
                            dblReturn = 3.5
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 0
                            If blnForgent2_0Series Then
                                compSetReturnSettings.LeftSideO = 3.296875
                                compSetReturnSettings.RightSideO = 3.296875
                            Else
                                compSetReturnSettings.LeftSideO = 3.3125
                                compSetReturnSettings.RightSideO = 3.3125
                            End If
                        End If
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' In the nosing variant of the 3 1/2" casings, non-Forgent offsets drop to
                    ' 3.28125 while the thickness stays 3.40625. The joints switch to
                    ' LapSillThrough.
                    Case "3 1/2"" Brickmould w/Standard Sill Nosing", "3 1/2"" Flat Casing w/Standard Sill Nosing"
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 3.28125 + dblmullDripCapOffset
                            compSetReturnSettings.LeftSideO = 3.28125 + dblmullDripCapOffset
                            compSetReturnSettings.RightSideO = 3.28125 + dblmullDripCapOffset
                        Else
                            dblReturn = 3.5
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 0
                            If blnForgent2_0Series Then
                                compSetReturnSettings.LeftSideO = 3.296875
                                compSetReturnSettings.RightSideO = 3.296875
                            Else
                                ' Each Forgent constant lives in its own case: this non-2.0 side
                                ' value is 3.312525, while the plain 3 1/2" case uses 3.3125. An
                                ' edit to one does not carry over to the other.
                                compSetReturnSettings.LeftSideO = 3.312525
                                compSetReturnSettings.RightSideO = 3.312525
                            End If
                        End If
                        strHeadJoint = "LapSillThrough"
                        strSillJoint = "LapSillThrough"
                    ' Baltimore Brickmould has no series split and writes all four offsets, SillO
                    ' included. Its thickness is 0, so the sill thickness field receives 0.
                    Case "Baltimore Brickmould"
                        dblReturn = 0
                        ' Example: a Latitude group with two vertical mulls at StartY 0 adds
                        ' 0.0625, giving HeadO 1.28125 and side offsets of 0.96883 + 0.0625 =
                        ' 1.03133.
                        compSetReturnSettings.HeadO = 1.21875 + dblmullDripCapOffset
                        compSetReturnSettings.SillO = 1.218755 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 0.96883 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 0.96883 + dblmullDripCapOffset
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' The nosing variant sets a 1.3125 thickness and leaves SillO at 0. The head
                    ' and side offsets are 1.125 plus the mull allowance, with both joints
                    ' LapSillThrough.
                    Case "Baltimore Brickmould w/Standard Sill Nosing"
                        dblReturn = 1.3125
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 1.125 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.125 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.125 + dblmullDripCapOffset
                        strHeadJoint = "LapSillThrough"
                        strSillJoint = "LapSillThrough"
                    ' J Channel is the only sill casing with its own Teutonic case, and that case
                    ' is reached only by Teutonic units that are not sliding doors.
                    Case """J"" Channel"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 0.78125
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0.78125 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 0.78125 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.78125 + dblmullDripCapOffset
                            Case "Windquest Series"
                                dblReturn = 0.7890625
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0.7890625 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 0.7890625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.7890625 + dblmullDripCapOffset
                            ' The mull allowance added in this case is always 0, because
                            ' dblmullDripCapOffset only grows when strCasingSeries is Latitude.
                            Case "Teutonic Series"
                                dblReturn = 0.81245
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0.812455 + dblmullDripCapOffset
                                compSetReturnSettings.LeftSideO = 0.81245 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.81245 + dblmullDripCapOffset
                            ' Forgent J Channel leaves the head and sill offsets at 0. It gives
                            ' the left and right sides separate constants, 0.765450 and 0.765545,
                            ' so the two sides are not interchangeable.
                            Case "Forgent Series"
                                dblReturn = 0.969
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 0.765450
                                compSetReturnSettings.RightSideO = 0.765545
                        End Select
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' Frame Expander sets its joint strings inside each series case. A series
                    ' outside the four listed therefore keeps both joints at Miter as well as a 0
                    ' thickness.
                    Case "Frame Expander"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.875
                                compSetReturnSettings.LeftSideO = 1.875
                                compSetReturnSettings.RightSideO = 1.875
                                ' Latitude and Windquest share identical Frame Expander numbers
                                ' and add no mull allowance. A Latitude group with mulls at StartY
                                ' 0 still gets 1.875.
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.875
                                compSetReturnSettings.LeftSideO = 1.875
                                compSetReturnSettings.RightSideO = 1.875
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            ' Both the head and sill joints of a non-sliding Teutonic unit become
                            ' LapHeadThrough. The mull allowance added to SillO and the sides is
                            ' always 0 for this series.
                            Case "Teutonic Series"
                                dblReturn = 2.094
                                compSetReturnSettings.SillO = 0 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.8905 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.8905 + dblmullDripCapOffset
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapHeadThrough"
                            ' For a Forgent sill piece, a second question decides the side
                            ' offsets. If the Installation Prep answer contains the text Frame
                            ' Expander, both side offsets become 0; otherwise they are 1.8905.
                            Case "Forgent Series"
                                dblReturn = 2.094
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0
                                ' This question is read from the first window's parent wrapping,
                                ' the same source as the casing selection read at the top.
                                Dim strFrameExpander As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                                                                                                "Casing-Jambs-Trim", _
                                                                                                "Installation Prep", _
                                                                                                True, _
                                                                                                "")
                                ' String.Contains is an ordinal, case-sensitive substring test, so
                                ' the phrase matches anywhere in the answer but only with this
                                ' exact capitalisation.
                                If strFrameExpander.Contains("Frame Expander") Then
                                    compSetReturnSettings.LeftSideO = 0
                                    compSetReturnSettings.RightSideO = 0
                                Else
                                    compSetReturnSettings.LeftSideO = 1.8905
                                    compSetReturnSettings.RightSideO = 1.8905
                                End If
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapHeadThrough"

                        End Select
                    ' This case is series-independent: thickness 0.53, head and sill offsets 0,
                    ' sides 0.125, and the joints LapHeadThrough and LapSillThrough. The head
                    ' branch repeats these exact values.
                    Case "Exterior Frame Extrusion w/Exterior Frame Extrusion Sill Nosing"
                        dblReturn = 0.53
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 0.125
                        compSetReturnSettings.RightSideO = 0.125
                        strHeadJoint = "LapHeadThrough"
                        strSillJoint = "LapSillThrough"
                End Select
            ' LeftSide and RightSide share one set of values; they differ only at the end, where
            ' the thickness goes to LeftSideT or RightSideT. In this branch the side offsets are 0
            ' in every case except Baltimore Brickmould, and only this branch adds the control
            ' drip-cap offset.
            Case "LeftSide", "RightSide"
                Select Case strCasingType
                    ' For a side piece, the sill and head offsets carry the casing width, and
                    ' HeadO also takes the control drip-cap offset. Example: Latitude with drip
                    ' cap needed gives SillO 1.8125 and HeadO 1.8125 + 0.25 = 2.0625.
                    Case "2"" Brickmould"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                compSetReturnSettings.SillO = 1.8125
                                compSetReturnSettings.HeadO = 1.8125 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 1.625
                                compSetReturnSettings.HeadO = 1.625 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                            ' The control drip-cap offset added to HeadO here is always 0. This
                            ' case is only reached when the first window's series is Forgent or
                            ' Teutonic, and only Latitude and Windquest set that offset.
                            Case "Forgent Series"
                                dblReturn = 1.989
                                If blnForgent2_0Series Then
                                    compSetReturnSettings.SillO = 1.796625
                                    compSetReturnSettings.HeadO = 1.796625 + dblctrDripCapOffset
                                Else
                                    compSetReturnSettings.SillO = 1.781
                                    compSetReturnSettings.HeadO = 1.781 + dblctrDripCapOffset
                                End If
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                        End Select
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' In the nosing variant, the head stays mitred while the sill laps
                    ' sill-through. SillO is 0 or negative depending on the series.
                    Case "2"" Brickmould w/Standard Sill Nosing"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 1.8125 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                            Case "Windquest Series"
                                dblReturn = 1.625
                                ' A negative SillO is passed through unchanged; Windquest uses
                                ' -0.1875 here.
                                compSetReturnSettings.SillO = -0.1875
                                compSetReturnSettings.HeadO = 1.625 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                            Case "Forgent Series"
                                dblReturn = 1.989
                                If blnForgent2_0Series Then
                                    ' Both Forgent variants share SillO -0.332750 and differ only
                                    ' in HeadO: 1.989 for 2.0, 2.02025 otherwise. Neither adds the
                                    ' control drip-cap offset.
                                    compSetReturnSettings.SillO = -0.332750
                                    compSetReturnSettings.HeadO = 1.989
                                Else
                                    compSetReturnSettings.SillO = -0.332750
                                    compSetReturnSettings.HeadO = 2.02025
                                End If
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                        End Select
                        strHeadJoint = "Miter"
                        strSillJoint = "LapSillThrough"
                    ' The 2 1/8" casings and Insert Strip add the mull allowance, not the control
                    ' drip-cap offset, to HeadO, and keep Miter joints. Example: Latitude with one
                    ' mull at StartY 0 gives HeadO 0.9688 + 0.03125 = 1.00005.
                    Case "2 1/8"" Brickmould"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 0.9688
                        compSetReturnSettings.HeadO = 0.9688 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 0
                        compSetReturnSettings.RightSideO = 0
                    Case "Insert Strip"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 0.9688
                        compSetReturnSettings.HeadO = 0.9688 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 0
                        compSetReturnSettings.RightSideO = 0
                    ' The thickness here is 0.9685, not the 1.9414 used for this casing on sill
                    ' and head pieces.
                    Case "2 1/8"" Brickmould w/Standard Sill Nosing"
                        dblReturn = 0.9685
                        compSetReturnSettings.SillO = 0.9685
                        compSetReturnSettings.HeadO = 0.9685 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 0
                        compSetReturnSettings.RightSideO = 0
                    ' Non-Forgent series, Teutonic included, take 3.40625 and add the control
                    ' drip-cap offset to HeadO. Forgent takes a 3.5 thickness and 3.3125 for sill
                    ' and head, with no 2.0 split.
                    Case "3 1/2"" Brickmould", "3 1/2"" Flat Casing"
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 3.40625
                            compSetReturnSettings.HeadO = 3.40625 + dblctrDripCapOffset
                            compSetReturnSettings.LeftSideO = 0
                            compSetReturnSettings.RightSideO = 0
                        Else
                            dblReturn = 3.5
                            compSetReturnSettings.SillO = 3.3125
                            compSetReturnSettings.HeadO = 3.3125
                            compSetReturnSettings.LeftSideO = 0
                            compSetReturnSettings.RightSideO = 0
                        End If
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' Non-Forgent side pieces get a small SillO of 0.03125. Forgent gets -0.3125
                    ' at the sill, and its HeadO depends on the 2.0 flag: 3.5 for 2.0, 3.5625
                    ' otherwise.
                    Case "3 1/2"" Brickmould w/Standard Sill Nosing", "3 1/2"" Flat Casing w/Standard Sill Nosing"
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 0.03125
                            compSetReturnSettings.HeadO = 3.40625 + dblctrDripCapOffset
                            compSetReturnSettings.LeftSideO = 0
                            compSetReturnSettings.RightSideO = 0
                        Else
                            dblReturn = 3.5
                            If blnForgent2_0Series Then
                                compSetReturnSettings.SillO = -0.3125
                                compSetReturnSettings.HeadO = 3.5
                            Else
                                compSetReturnSettings.SillO = -0.3125
                                compSetReturnSettings.HeadO = 3.5625
                            End If
                            compSetReturnSettings.LeftSideO = 0
                            compSetReturnSettings.RightSideO = 0
                        End If
                        strHeadJoint = "Miter"
                        strSillJoint = "LapSillThrough"
                    ' Baltimore Brickmould is the only side case that writes nonzero side offsets,
                    ' and it adds the mull allowance to all four. Its thickness is 0, so LeftSideT
                    ' or RightSideT becomes 0.
                    Case "Baltimore Brickmould"
                        dblReturn = 0
                        compSetReturnSettings.HeadO = 1.21875 + dblmullDripCapOffset
                        compSetReturnSettings.SillO = 1.218755 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.21875 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.21875 + dblmullDripCapOffset
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' HeadO adds the control drip-cap offset to 0.65625. Example: Windquest with
                    ' drip cap needed gives 0.65625 + 0.375 = 1.03125, while SillO stays 0.65625.
                    Case "Baltimore Brickmould w/Standard Sill Nosing"
                        dblReturn = 1.3125
                        compSetReturnSettings.SillO = 0.65625
                        compSetReturnSettings.HeadO = 0.65625 + dblctrDripCapOffset
                        compSetReturnSettings.LeftSideO = 0
                        compSetReturnSettings.RightSideO = 0
                        strHeadJoint = "Miter"
                        strSillJoint = "LapSillThrough"
                    ' Joints are set inside each series case, so a series outside the four listed
                    ' leaves thickness 0 and both joints at Miter.
                    Case """J"" Channel"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 0.78125
                                compSetReturnSettings.SillO = 0.78125
                                compSetReturnSettings.HeadO = 0.78125 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                            Case "Windquest Series"
                                dblReturn = 0.7890625
                                compSetReturnSettings.SillO = 0.7890625
                                compSetReturnSettings.HeadO = 0.7890625 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                            ' This is the only place the door flag is read. If any window in the
                            ' group is a swinging, entrance or tilt-slide door, the piece takes
                            ' 0.38352 for thickness, sill and head; otherwise it takes 0.68745. No
                            ' drip-cap offset is added.
                            Case "Teutonic Series"
                                If blnDoorUnit Then
                                    dblReturn = 0.38352
                                    compSetReturnSettings.SillO = 0.38352
                                    compSetReturnSettings.HeadO = 0.38352
                                    compSetReturnSettings.LeftSideO = 0
                                    compSetReturnSettings.RightSideO = 0
                                    strHeadJoint = "Miter"
                                    strSillJoint = "Miter"
                                Else
                                    dblReturn = 0.68745
                                    compSetReturnSettings.SillO = 0.68745
                                    compSetReturnSettings.HeadO = 0.68745
                                    compSetReturnSettings.LeftSideO = 0
                                    compSetReturnSettings.RightSideO = 0
                                    strHeadJoint = "Miter"
                                    strSillJoint = "Miter"
                                End If
                            ' Forgent side pieces use a 0.969 thickness but 0.765545 for sill and
                            ' head, with no 2.0 split.
                            Case "Forgent Series"
                                dblReturn = 0.969
                                compSetReturnSettings.SillO = 0.765545
                                compSetReturnSettings.HeadO = 0.765545
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                        End Select
                    ' Latitude and Windquest start from a negative -0.09375 and add the control
                    ' drip-cap offset to HeadO. Example: a Windquest group needing drip cap ends
                    ' with HeadO -0.09375 + 0.375 = 0.28125.
                    Case "Frame Expander"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = -0.09375
                                compSetReturnSettings.HeadO = -0.09375 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = -0.09375
                                compSetReturnSettings.HeadO = -0.09375 + dblctrDripCapOffset
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            ' Teutonic and Forgent share -0.203 for sill and head, but their sill
                            ' joints differ: LapSillThrough for Teutonic, LapHeadThrough for
                            ' Forgent.
                            Case "Teutonic Series"
                                dblReturn = 2.094
                                compSetReturnSettings.SillO = -0.203
                                compSetReturnSettings.HeadO = -0.203
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            Case "Forgent Series"
                                dblReturn = 2.094
                                compSetReturnSettings.SillO = -0.203
                                compSetReturnSettings.HeadO = -0.203
                                compSetReturnSettings.LeftSideO = 0
                                compSetReturnSettings.RightSideO = 0
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapHeadThrough"
                        End Select
                    ' Brickmold Support only has values for Forgent and for the two casing
                    ' selections below. Any other series or selection assigns nothing, leaving
                    ' thickness 0 and both joints at Miter.
                    Case "Brickmold Support"
                        If strCasingSeries = "Forgent Series" Then
                            ' Whether this support sits under 2" Brickmould or 3 1/2" Flat Casing
                            ' is decided by the Exterior Casing/Accessories answer read at the
                            ' top, matched as an exact string.
                            Select Case strPartMeasurementHelper
                                Case "2"" Brickmould"
                                    dblReturn = 0.53
                                    ' The two supports share a 0.53 thickness and SillO -0.33275.
                                    ' They differ only in HeadO: -1.448 under 2" Brickmould,
                                    ' -2.963 under 3 1/2" Flat Casing.
                                    compSetReturnSettings.SillO = -0.3327500
                                    compSetReturnSettings.HeadO = -1.448
                                    compSetReturnSettings.LeftSideO = 0
                                    compSetReturnSettings.RightSideO = 0
                                    strHeadJoint = "Miter"
                                    strSillJoint = "LapSillThrough"
                                Case "3 1/2"" Flat Casing"
                                    dblReturn = 0.53
                                    compSetReturnSettings.SillO = -0.3327500
                                    compSetReturnSettings.HeadO = -2.963
                                    compSetReturnSettings.LeftSideO = 0
                                    compSetReturnSettings.RightSideO = 0
                                    strHeadJoint = "Miter"
                                    strSillJoint = "LapSillThrough"
                            End Select
                        End If
                    ' Side pieces take 0.53 for thickness and HeadO but 0.501 for SillO. The head
                    ' laps head-through and the sill laps sill-through.
                    Case "Exterior Frame Extrusion w/Exterior Frame Extrusion Sill Nosing"
                        dblReturn = 0.53
                        compSetReturnSettings.SillO = 0.501
                        compSetReturnSettings.HeadO = 0.53
                        compSetReturnSettings.LeftSideO = 0
                        compSetReturnSettings.RightSideO = 0
                        strHeadJoint = "LapHeadThrough"
                        strSillJoint = "LapSillThrough"
                End Select
            ' The head branch mirrors the sill branch. HeadO is 0 in every case except Baltimore
            ' Brickmould, and in most cases the sill and side offsets carry the casing width plus
            ' the mull allowance.
            Case "Head"
                Select Case strCasingType
                    Case "2"" Brickmould"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                ' Example: a Latitude head piece with two vertical mulls at StartY
                                ' 0 gets SillO and side offsets of 1.8125 + 0.0625 = 1.875.
                                compSetReturnSettings.SillO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.8125 + dblmullDripCapOffset
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.625 + dblmullDripCapOffset
                            ' Forgent adds the mull allowance to SillO but not to the sides. Since
                            ' that allowance only grows for Latitude, it is 0 here either way.
                            Case "Forgent Series"
                                dblReturn = 1.989
                                compSetReturnSettings.HeadO = 0
                                If blnForgent2_0Series Then
                                    compSetReturnSettings.SillO = 1.796625 + dblmullDripCapOffset
                                    compSetReturnSettings.LeftSideO = 1.796625
                                    compSetReturnSettings.RightSideO = 1.796625
                                Else
                                    compSetReturnSettings.SillO = 1.781 + dblmullDripCapOffset
                                    compSetReturnSettings.LeftSideO = 1.781
                                    compSetReturnSettings.RightSideO = 1.781
                                End If
                        End Select
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' For Latitude and Windquest, the nosing variant keeps the plain 2" numbers
                    ' and, unlike the sill and side branches, keeps Miter joints. Only Forgent
                    ' changes, moving SillO to 1.248.
                    Case "2"" Brickmould w/Standard Sill Nosing"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.8125
                                compSetReturnSettings.SillO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.8125 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.8125 + dblmullDripCapOffset
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.625 + dblmullDripCapOffset
                            Case "Forgent Series"
                                dblReturn = 1.989
                                compSetReturnSettings.SillO = 1.248
                                compSetReturnSettings.HeadO = 0
                                If blnForgent2_0Series Then
                                    compSetReturnSettings.LeftSideO = 1.796625
                                    compSetReturnSettings.RightSideO = 1.796625
                                Else
                                    compSetReturnSettings.LeftSideO = 1.781
                                    compSetReturnSettings.RightSideO = 1.781
                                End If
                        End Select
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' As in the sill branch, these three casings ignore the series and the joints,
                    ' so every series gets the same values with Miter joints.
                    Case "2 1/8"" Brickmould"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9688 + dblmullDripCapOffset
                    Case "Insert Strip"
                        dblReturn = 1.9688
                        compSetReturnSettings.SillO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 1.9688 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9688 + dblmullDripCapOffset
                    Case "2 1/8"" Brickmould w/Standard Sill Nosing"
                        dblReturn = 1.9414
                        compSetReturnSettings.SillO = 1.9414 + dblmullDripCapOffset
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 1.9414 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.9414 + dblmullDripCapOffset
                    ' Forgent head pieces for the 3 1/2" casings set the sill and head offsets to
                    ' 0. Only the side offsets depend on the 2.0 flag.
                    Case "3 1/2"" Brickmould", "3 1/2"" Flat Casing"
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.HeadO = 0
                            compSetReturnSettings.LeftSideO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.RightSideO = 3.40625 + dblmullDripCapOffset
                        Else
                            dblReturn = 3.5
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 0
                            If blnForgent2_0Series Then
                                compSetReturnSettings.LeftSideO = 3.296875
                                compSetReturnSettings.RightSideO = 3.296875
                            Else
                                compSetReturnSettings.LeftSideO = 3.3125
                                compSetReturnSettings.RightSideO = 3.3125
                            End If
                        End If
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' The nosing variant repeats the plain 3 1/2" head values apart from the
                    ' non-2.0 Forgent side offset, 3.312525, and keeps Miter joints at both ends.
                    Case "3 1/2"" Brickmould w/Standard Sill Nosing", "3 1/2"" Flat Casing w/Standard Sill Nosing"
                        If strCasingSeries <> "Forgent Series" Then
                            dblReturn = 3.40625
                            compSetReturnSettings.SillO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.HeadO = 0
                            compSetReturnSettings.LeftSideO = 3.40625 + dblmullDripCapOffset
                            compSetReturnSettings.RightSideO = 3.40625 + dblmullDripCapOffset
                        Else
                            dblReturn = 3.5
                            compSetReturnSettings.SillO = 0
                            compSetReturnSettings.HeadO = 0
                            If blnForgent2_0Series Then
                                compSetReturnSettings.LeftSideO = 3.296875
                                compSetReturnSettings.RightSideO = 3.296875
                            Else
                                compSetReturnSettings.LeftSideO = 3.312525
                                compSetReturnSettings.RightSideO = 3.312525
                            End If
                        End If
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' The values match the side branch's Baltimore case: thickness 0, all four
                    ' offsets set, and 1.218755 at the sill.
                    Case "Baltimore Brickmould"
                        dblReturn = 0
                        compSetReturnSettings.HeadO = 1.21875 + dblmullDripCapOffset
                        compSetReturnSettings.SillO = 1.218755 + dblmullDripCapOffset
                        compSetReturnSettings.LeftSideO = 1.21875 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.21875 + dblmullDripCapOffset
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' The nosing variant has a 1.3125 thickness and HeadO 0. The other offsets are
                    ' 1.25 plus the mull allowance, with Miter joints at both ends.
                    Case "Baltimore Brickmould w/Standard Sill Nosing"
                        dblReturn = 1.3125
                        compSetReturnSettings.SillO = 1.25 + dblmullDripCapOffset
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 1.25 + dblmullDripCapOffset
                        compSetReturnSettings.RightSideO = 1.25 + dblmullDripCapOffset
                        strHeadJoint = "Miter"
                        strSillJoint = "Miter"
                    ' For Latitude, Windquest and Teutonic, the J Channel head piece mirrors the
                    ' sill piece with the roles of SillO and HeadO swapped. Forgent again zeroes
                    ' both and splits the two sides.
                    Case """J"" Channel"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 0.78125
                                compSetReturnSettings.SillO = 0.78125 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 0.78125 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.78125 + dblmullDripCapOffset
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                            Case "Windquest Series"
                                dblReturn = 0.7890625
                                compSetReturnSettings.SillO = 0.7890625 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 0.7890625 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.7890625 + dblmullDripCapOffset
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                            Case "Teutonic Series"
                                dblReturn = 0.81245
                                compSetReturnSettings.SillO = 0.81245 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 0.81245 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 0.81245 + dblmullDripCapOffset
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                            Case "Forgent Series"
                                dblReturn = 0.969
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 0.765450
                                compSetReturnSettings.RightSideO = 0.765545
                                strHeadJoint = "Miter"
                                strSillJoint = "Miter"
                        End Select
                    ' For Latitude and Windquest, the Frame Expander head piece mirrors the sill
                    ' piece with SillO and HeadO swapped. Forgent here always uses 1.8905 for the
                    ' sides and never asks the Installation Prep question.
                    Case "Frame Expander"
                        Select Case strCasingSeries
                            Case "Latitude Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 1.875
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.875
                                compSetReturnSettings.RightSideO = 1.875
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            Case "Windquest Series"
                                dblReturn = 1.625
                                compSetReturnSettings.SillO = 1.875
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.875
                                compSetReturnSettings.RightSideO = 1.875
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapSillThrough"
                            Case "Teutonic Series"
                                dblReturn = 2.094
                                ' 0 + dblmullDripCapOffset is always 0 in this case, because the
                                ' mull allowance only accrues when the series is Latitude.
                                compSetReturnSettings.SillO = 0 + dblmullDripCapOffset
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.8905 + dblmullDripCapOffset
                                compSetReturnSettings.RightSideO = 1.8905 + dblmullDripCapOffset
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapHeadThrough"
                            Case "Forgent Series"
                                dblReturn = 2.094
                                compSetReturnSettings.SillO = 0
                                compSetReturnSettings.HeadO = 0
                                compSetReturnSettings.LeftSideO = 1.8905
                                compSetReturnSettings.RightSideO = 1.8905
                                strHeadJoint = "LapHeadThrough"
                                strSillJoint = "LapHeadThrough"
                        End Select
                    ' Head supports keep SillO and HeadO at 0 and give negative side offsets:
                    ' -1.789 under 2" Brickmould and -3.3045 under 3 1/2" Flat Casing. Any other
                    ' series or selection leaves thickness 0.
                    Case "Brickmold Support"
                        If strCasingSeries = "Forgent Series" Then
                            Select Case strPartMeasurementHelper
                                Case "2"" Brickmould"
                                    dblReturn = 0.53
                                    compSetReturnSettings.SillO = 0
                                    compSetReturnSettings.HeadO = 0
                                    compSetReturnSettings.LeftSideO = -1.789
                                    compSetReturnSettings.RightSideO = -1.789
                                    strHeadJoint = "Miter"
                                    strSillJoint = "Miter"
                                Case "3 1/2"" Flat Casing"
                                    dblReturn = 0.53
                                    compSetReturnSettings.SillO = 0
                                    compSetReturnSettings.HeadO = 0
                                    compSetReturnSettings.LeftSideO = -3.3045
                                    compSetReturnSettings.RightSideO = -3.3045
                                    strHeadJoint = "Miter"
                                    strSillJoint = "Miter"
                            End Select
                        End If
                    Case "Exterior Frame Extrusion w/Exterior Frame Extrusion Sill Nosing"
                        dblReturn = 0.53
                        compSetReturnSettings.SillO = 0
                        compSetReturnSettings.HeadO = 0
                        compSetReturnSettings.LeftSideO = 0.125
                        compSetReturnSettings.RightSideO = 0.125
                        strHeadJoint = "LapHeadThrough"
                        strSillJoint = "LapSillThrough"
                End Select
        End Select

        '/// Assign the Casing/Accessory thicknesses
        Select Case strOrientaion
            ' Only the requested side's thickness field is written. An orientation string outside
            ' these four has also matched no branch above, so it writes no thickness and leaves
            ' both joints at Miter.
            Case "Head" : compSetReturnSettings.HeadT = dblReturn
            Case "Sill" : compSetReturnSettings.SillT = dblReturn
            Case "LeftSide" : compSetReturnSettings.LeftSideT = dblReturn
            Case "RightSide" : compSetReturnSettings.RightSideT = dblReturn
        End Select
        '/// Finalize the settings in the compSetReturnSettings
        Select Case strHeadJoint
            ' The head joint string is mapped onto ConstructionType here. Any string that is not
            ' listed falls back to Miter, the same result as an explicit Miter.
            Case "LapHeadThrough" : compSetReturnSettings.RectHead = ConstructionType.LapHeadThrough
            Case "LapSillThrough" : compSetReturnSettings.RectHead = ConstructionType.LapSillThrough
            Case "LapSideThrough" : compSetReturnSettings.RectHead = ConstructionType.LapSideThrough
            Case "Miter" : compSetReturnSettings.RectHead = ConstructionType.Miter
            Case Else : compSetReturnSettings.RectHead = ConstructionType.Miter
        End Select
        '/// Finalize the settings in the compSetReturnSettings
        Select Case strSillJoint
            ' The sill joint is mapped separately so head and sill can differ, as in the nosing
            ' and Frame Expander cases where the head mitres or laps head-through while the sill
            ' laps sill-through.
            Case "LapHeadThrough" : compSetReturnSettings.RectSill = ConstructionType.LapHeadThrough
            Case "LapSillThrough" : compSetReturnSettings.RectSill = ConstructionType.LapSillThrough
            Case "LapSideThrough" : compSetReturnSettings.RectSill = ConstructionType.LapSideThrough
            Case "Miter" : compSetReturnSettings.RectSill = ConstructionType.Miter
            Case Else : compSetReturnSettings.RectSill = ConstructionType.Miter
        End Select
        '/// Return the value
        Return compSetReturnSettings
    End Function


#End Region

End Class
