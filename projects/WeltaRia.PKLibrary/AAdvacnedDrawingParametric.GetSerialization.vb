' Builds an XML string that records a parametric drawing object's state. The root "ADP" element
' carries the numeric type, assembly and class name, and then child elements. Most scalar settings
' are compared with a freshly constructed GeneralShapeParametric and are written only when they
' differ from it. Nested objects serialize themselves with the same two flags, and their XML is
' spliced in unchanged. Subclasses add their own elements through AppendCustomSerialization, which
' runs last, just before the root element closes.
Option Strict Off
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Globalization
Imports System.Text
Imports System.Xml


Imports ZALDETIA.Controls.RenderControl.Primes
Imports TormeVex

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP


#Region "Fields"

    'Drawing Variables

#End Region

#Region " Serialization Methods "

    ''' <summary>
    ''' Returns the finished XML fragment as a string built entirely in memory. ForStandard and
    ''' ForHashCode do not change which elements this method writes; they are only passed on to each
    ''' nested GetSerialization call and to AppendCustomSerialization.
    ''' </summary>
    Public Overrides Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
        Dim oStringbuild As New StringBuilder
        ' The writer writes into oStringbuild, but the text there is complete only after the
        ' writer is flushed and closed at the end of this method.
        Dim oSW As XmlWriter = XmlWriter.Create(oStringbuild, XmlSettingHelper.GetSettings)
        ' SD is a default-constructed instance used only as a baseline. Each guarded element below
        ' is skipped when the field equals SD's value, so a missing element means the value equals
        ' this default.
        Dim SD As New GeneralShapeParametric

        oSW.WriteStartElement("ADP")
        ' The Type enum is stored as its integer value, so renumbering that enum changes the
        ' meaning of existing output.
        oSW.WriteAttributeString("Type", CInt(Me.Type).ToString)
        Dim oType As System.Type = Me.GetType
        ' The assembly and class name come from the runtime type, so a subclass instance records
        ' its own concrete type rather than this base class.
        oSW.WriteAttributeString("AssemblyName", oType.Assembly.FullName)
        oSW.WriteAttributeString("ClassName", oType.FullName)

        'Not Serialized on RenderForm Standard
        oSW.WriteStartElement("ID")
        ' ID is written unconditionally, with no comparison against the baseline.
        oSW.WriteAttributeString("Value", oID.ToString)
        oSW.WriteEndElement()

        ' Assigned window, windowset and mull are recorded only by identifier, never by content.
        ' Nothing is written when the reference is Nothing.
        If oAssignedWindow IsNot Nothing Then
            oSW.WriteStartElement("AssignedWindowID")
            oSW.WriteAttributeString("Value", oAssignedWindow.BackendID.ToString)
            oSW.WriteEndElement()
        End If

        If oAssignedWindowset IsNot Nothing Then
            oSW.WriteStartElement("AssignedWindowsetID")
            oSW.WriteAttributeString("Value", oAssignedWindowset.BackendID.ToString)
            oSW.WriteEndElement()
        End If

        If oAssignedMull IsNot Nothing Then
            oSW.WriteStartElement("AssignedMullID")
            oSW.WriteAttributeString("Value", oAssignedMull.MullID.ToString)
            oSW.WriteEndElement()
        End If

        ' Enum-valued fields such as Shape and Facing are compared with the baseline and written
        ' as integers via CInt.
        If oShape <> SD.oShape Then
            oSW.WriteStartElement("Shape")
            oSW.WriteAttributeString("Value", CInt(oShape).ToString)
            oSW.WriteEndElement()
        End If

        If oFacing <> SD.oFacing Then
            oSW.WriteStartElement("Facing")
            oSW.WriteAttributeString("Value", CInt(oFacing).ToString)
            oSW.WriteEndElement()
        End If

        If dStartX <> SD.dStartX Then
            'Writing ADP StartX
            oSW.WriteStartElement("StartX")
            ' Doubles use the invariant culture, so a width of 12.5 is written as "12.5" and never
            ' as "12,5" on a machine with a comma-decimal locale. The comparison with the default
            ' is exact, so any difference at all causes the element to be written.
            oSW.WriteAttributeString("Value", dStartX.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dStartY <> SD.dStartY Then
            'Writing ADP StartY
            oSW.WriteStartElement("StartY")
            oSW.WriteAttributeString("Value", dStartY.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dWidth <> SD.dWidth Then
            'Writing ADP Width
            oSW.WriteStartElement("Width")
            oSW.WriteAttributeString("Value", dWidth.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dHeight <> SD.dHeight Then
            'Writing ADP Height
            oSW.WriteStartElement("Height")
            oSW.WriteAttributeString("Value", dHeight.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dHeadLength <> SD.dHeadLength Then
            'Writing ADP HeadLength
            oSW.WriteStartElement("HeadLength")
            oSW.WriteAttributeString("Value", dHeadLength.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dShortSide <> SD.dShortSide Then
            'Writing ADP ShortSide
            oSW.WriteStartElement("ShortSide")
            oSW.WriteAttributeString("Value", dShortSide.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dRadius <> SD.dRadius Then
            'Writing ADP Radius
            oSW.WriteStartElement("Radius")
            oSW.WriteAttributeString("Value", dRadius.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dMinorRadius <> SD.dMinorRadius Then
            'Writing ADP MinorRadius
            oSW.WriteStartElement("MinorRadius")
            oSW.WriteAttributeString("Value", dMinorRadius.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dMajorRadius <> SD.dMajorRadius Then
            'Writing ADP MajorRadius
            oSW.WriteStartElement("MajorRadius")
            oSW.WriteAttributeString("Value", dMajorRadius.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dHorizontalDistance <> SD.dHorizontalDistance Then
            'Writing ADP HorizontalDistance
            oSW.WriteStartElement("HorizontalDistance")
            oSW.WriteAttributeString("Value", dHorizontalDistance.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dVerticalFaceDimension <> SD.dVerticalFaceDimension Then
            'Writing ADP VerticalFaceDimension
            oSW.WriteStartElement("VerticalFaceDimension")
            oSW.WriteAttributeString("Value", dVerticalFaceDimension.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dHorizontalFaceDimension <> SD.dHorizontalFaceDimension Then
            'Writing ADP HorizontalFaceDimension
            oSW.WriteStartElement("HorizontalFaceDimension")
            oSW.WriteAttributeString("Value", dHorizontalFaceDimension.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If dInsideFaceDimension <> SD.dInsideFaceDimension Then
            'Writing ADP InsideFaceDimension
            oSW.WriteStartElement("InsideFaceDimension")
            oSW.WriteAttributeString("Value", dInsideFaceDimension.ToString(CultureInfo.InvariantCulture))
            oSW.WriteEndElement()
        End If

        If oGeneralOrientation <> SD.oGeneralOrientation Then
            'Writing ADP GeneralOrientation
            oSW.WriteStartElement("GeneralOrientation")
            oSW.WriteAttributeString("Value", CInt(oGeneralOrientation).ToString)
            oSW.WriteEndElement()
        End If

        If bAutoCalculateShape <> SD.bAutoCalculateShape Then
            'Writing ADP AutoCalculateShape
            oSW.WriteStartElement("AutoCalculateShape")
            ' Boolean fields use ToString, which yields "True" or "False".
            oSW.WriteAttributeString("Value", bAutoCalculateShape.ToString)
            oSW.WriteEndElement()
        End If

        If bHoldSize <> SD.bHoldSize Then
            'Writing ADP HoldSize
            oSW.WriteStartElement("HoldSize")
            oSW.WriteAttributeString("Value", bHoldSize.ToString)
            oSW.WriteEndElement()
        End If

        If bHoldLocation <> SD.bHoldLocation Then
            'Writing ADP HoldLocation
            oSW.WriteStartElement("HoldLocation")
            oSW.WriteAttributeString("Value", bHoldLocation.ToString)
            oSW.WriteEndElement()
        End If

        If bDrawParametric <> SD.bDrawParametric Then
            'Writing ADP DrawParametric
            oSW.WriteStartElement("DrawParametric")
            oSW.WriteAttributeString("Value", bDrawParametric.ToString)
            oSW.WriteEndElement()
        End If

        If oFillStyle <> SD.oFillStyle Then
            'Writing ADP FillStyle
            oSW.WriteStartElement("FillStyle")
            oSW.WriteAttributeString("Value", CInt(oFillStyle).ToString)
            oSW.WriteEndElement()
        End If

        If bCloseShape <> SD.bCloseShape Then
            'Writing ADP bCloseShape
            oSW.WriteStartElement("CloseShape")
            oSW.WriteAttributeString("Value", bCloseShape.ToString)
            oSW.WriteEndElement()
        End If

        If bAutoGenerateComponents <> SD.bAutoGenerateComponents Then
            'Writing ADP AutoGenerateComponents
            oSW.WriteStartElement("AutoGenerateComponents")
            oSW.WriteAttributeString("Value", bAutoGenerateComponents.ToString)
            oSW.WriteEndElement()
        End If

        ' Offset settings go through the same inequality check against the baseline as the fields
        ' above. Their own serialization is then inserted raw inside the wrapper element; WriteRaw
        ' does no escaping or well-formedness checking, so the nested output must already be valid
        ' XML.
        If oAssignedOffsetSettings <> SD.oAssignedOffsetSettings Then
            'Not Serialized on RenderForm Standard
            oSW.WriteStartElement("AssignedOffsetSettings")
            oSW.WriteRaw(oAssignedOffsetSettings.GetSerialization(ForStandard, ForHashCode))
            oSW.WriteEndElement()
        End If


        If bAddReportingLayers <> SD.bAddReportingLayers Then
            'Writing ADP AddReportingLayers
            oSW.WriteStartElement("AddReportingLayers")
            oSW.WriteAttributeString("Value", bAddReportingLayers.ToString)
            oSW.WriteEndElement()
        End If

        If bSyncingEnabled <> SD.bSyncingEnabled Then
            'Writing ADP bSyncingEnabled
            oSW.WriteStartElement("SyncingEnabled")
            oSW.WriteAttributeString("Value", bSyncingEnabled.ToString)
            oSW.WriteEndElement()
        End If

        If RecalculationMethod <> SD.RecalculationMethod Then
            'Writing ADP RecalculationMethod
            oSW.WriteStartElement("RecalculationMethod")
            ' Unlike the enum fields above, which are written with CInt, this value is written
            ' through ToString.
            oSW.WriteAttributeString("Value", RecalculationMethod.ToString)
            oSW.WriteEndElement()
        End If


        If oShapeLookupList <> SD.oShapeLookupList Then
            'Writing ADP ShapeLookupList
            oSW.WriteStartElement("ShapeLookupList")
            oSW.WriteAttributeString("Value", CInt(oShapeLookupList).ToString)
            oSW.WriteEndElement()
        End If

        ' DrawingSettings, SubUnitCreationAttributes and DrawChildrenParametrics are always
        ' written, with no baseline comparison. They use the same raw-insertion pattern as the
        ' offset settings.
        oSW.WriteStartElement("DrawingSettings")
        oSW.WriteRaw(oDrawingSettings.GetSerialization(ForStandard, ForHashCode))
        oSW.WriteEndElement()

        oSW.WriteStartElement("SubUnitCreationAttributes")
        oSW.WriteRaw(SubUnitCreationAttributes.GetSerialization(ForStandard, ForHashCode))
        oSW.WriteEndElement()

        oSW.WriteStartElement("DrawChildrenParametrics")
        oSW.WriteAttributeString("Value", DrawChildrenParametrics.ToString)
        oSW.WriteEndElement()

        ' Each collection emits its wrapper element only when it has items. An empty collection
        ' leaves no trace, so empty and absent look the same in the output.
        If oComponents.Count > 0 Then

            'Write Open XML tag for Components
            oSW.WriteStartElement("Components")
            ' Each component writes its whole element itself; no per-item wrapper is added here.
            For Each item As IComponent In oComponents
                oSW.WriteRaw(item.GetSerialization(ForStandard, ForHashCode))
            Next
            oSW.WriteEndElement()
        End If

        If oAdorners.Count > 0 Then

            'Write Open XML tag for AADPAdorner
            oSW.WriteStartElement("Adorners")
            ' Adorners are keyed by string, so each entry gets an Adorner wrapper whose Key
            ' attribute keeps the key next to the adorner's XML. Items appear in the dictionary's
            ' enumeration order.
            For Each oAADPAdorner As KeyValuePair(Of String, AADPAdorner) In oAdorners
                oSW.WriteStartElement("Adorner")
                oSW.WriteAttributeString("Key", oAADPAdorner.Key)
                oSW.WriteRaw(oAADPAdorner.Value.GetSerialization(ForStandard, ForHashCode))
                oSW.WriteEndElement()
            Next
            oSW.WriteEndElement()
        End If

        If DrawingDetails.Count > 0 Then

            'Write Open XML tag for DrawingDetails
            oSW.WriteStartElement("DrawingDetails")
            ' Drawing details follow the same keyed-wrapper pattern as the adorners.
            For Each oDrawingDetail As KeyValuePair(Of String, AADPDrawingDetail) In DrawingDetails
                oSW.WriteStartElement("DrawingDetail")
                oSW.WriteAttributeString("Key", oDrawingDetail.Key)
                oSW.WriteRaw(oDrawingDetail.Value.GetSerialization(ForStandard, ForHashCode))
                oSW.WriteEndElement()
            Next
            oSW.WriteEndElement()
        End If

        If MeasurementsInfo.Count > 0 Then
            'This XML tag defines a collection which will contain all Defined MeasurementsInfos on the Model
            'Write Open XML tag for MeasurementInfo
            oSW.WriteStartElement("MeasurementsInfos")
            For Each mes As KeyValuePair(Of ExtendedMeasurementTypes, IMeasurementInfo) In MeasurementsInfo
                oSW.WriteStartElement("MeasurementsInfo")      'Not Serialized on RenderForm Standard
                ' The measurement-type key is stored as its integer value, just like the other
                ' enums.
                oSW.WriteAttributeString("MeasurementType", CInt(mes.Key).ToString)
                oSW.WriteRaw(mes.Value.GetSerialization(ForStandard, ForHashCode))
                oSW.WriteEndElement()
            Next
            oSW.WriteEndElement()
        End If

        ' The hook runs after every base element has been written and while the ADP element is
        ' still open. Anything a subclass writes therefore becomes the last children of the root.
        AppendCustomSerialization(oSW, ForStandard, ForHashCode)

        ' This closes the ADP root. Flush and Close then push any buffered text into oStringbuild,
        ' so the string is read only after both.
        oSW.WriteEndElement()
        oSW.Flush()
        oSW.Close()

        Return oStringbuild.ToString

    End Function

    ''' <summary>
    ''' Does nothing by default. An override receives the open writer positioned inside the ADP
    ''' element and must leave that element and the writer open, because GetSerialization ends the
    ''' root and closes the writer after this returns.
    ''' </summary>
    Public Overridable Sub AppendCustomSerialization(ByVal Writer As XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
    End Sub

#End Region

End Class
