' Builds a product's description text by collecting description groups from several data gatherers
' into DescriptionClass.DescGroupList, applying per-group overrides and formatting, sorting the
' groups by Order and assembling the final line-item text. The same class also supplies
' overridable hooks for copying drawing sections into a common's extra fields, for working out
' lead times, and for defining performance ratings and storing their values. Rating values are
' stored under the same back-end names that GetPerformanceRatingDefinitions assigns, and -1 marks
' a numeric rating as not set. GetLeadTimeCommon calls CalculateLeadTimeWindow on each window, so
' GetPurchasingLeadTimeCommon only sees those per-window values after it has run.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSAPKLibrary

Imports TormeVex.General
Imports TormeVex.NameValue

Partial Public Class NonCS_Description : Inherits VSAPKLibrary

#Region "Get Description Text"

    ''' <summary>
    ''' Gathers up the description information about the common.
    ''' </summary>
    ''' <param name="DescriptionClass">Object that will hold a variety of information regarding the common and the description that will be created.</param>
    ''' <param name="SourceCommon">The common for which the description will be created.</param>
    ''' <returns>String containing the full description.</returns>
    ''' <remarks>
    ''' - If additonal tags (.[tagname]) need to be used, define an alternate description and store it in ExtendedProperty.ClassTypeName.Class[Common]Description.[tagname].Its value should 
    '''   be surrounded in square braces, otherwise an invaild extended property will be created.
    ''' - If additional formating need to be done, override GetCustomDescription(). Do note that the function is called twixe, once for the Common description and once for the Room description. Should
    '''   CustomTags need to be used, the CustomTags have to be set PRIOR to calling the built-in description function.
    ''' </remarks>
    Public Overridable Function GetDescriptionText(ByRef DescriptionClass As clsDescription, ByVal SourceCommon As VSACommon) As String

        ' Three of the gatherers produce several groups at once, so each fills its own list. The
        ' whole list is then appended to DescriptionClass.DescGroupList, and the Order values
        ' those groups carry are whatever the gatherer assigned.
        Dim FormattedCustomDescGroupList As List(Of clsDescriptionGroup)
        Dim ContainerDescGroupList As List(Of clsDescriptionGroup)
        Dim DescGroupList As List(Of clsDescriptionGroup)

        Dim DescGroup As clsDescriptionGroup
        ' ClassDesc stays Nothing until it is read from FullLineItemDescription at the end; no
        ' other path assigns it.
        Dim ClassDesc As String = Nothing

        'Set up the group so the overall configuration tags can be processed
        DescGroup = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)

        'Adjust system by setting restricted units for efficiency
        SourceCommon = Desc_SetRestrictedUnitsForDescription(DescriptionClass, SourceCommon)

        ' IsNot compares references, so the window keys are rebuilt only when the restricting step
        ' handed back a different common object. The keys for each of that object's windows are
        ' written into KeysList, which later steps can then match against the windows actually
        ' being described. When the same object comes back, the rebuild is skipped.
        If DescriptionClass.OriginalCommon IsNot SourceCommon Then
            For Each Window As AWindow In SourceCommon.Windows
                Me.BuildWindowKeysList(Window, SourceCommon, KeysList)
            Next
        End If

        ' The group is created again here so that it is built from the common returned by
        ' Desc_SetRestrictedUnitsForDescription, not from the one originally passed in.
        DescGroup = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)

        'Start Order for "normal" fields at 1
        DescGroup.Order = 1

        ' The gatherer returns the group, and that returned reference, not necessarily the
        ' instance created above, is what gets added to the list.
        DescGroup = Desc_GetOverallProductData(SourceCommon, DescriptionClass, DescGroup)
        DescriptionClass.DescGroupList.Add(DescGroup)

        ' A fresh list is passed in and the returned list replaces it. Whatever comes back,
        ' possibly empty, is appended as is.
        ContainerDescGroupList = New List(Of clsDescriptionGroup)
        ContainerDescGroupList = Desc_GetWindowDimensionData(SourceCommon, DescriptionClass, ContainerDescGroupList)
        DescriptionClass.DescGroupList.AddRange(ContainerDescGroupList)

        DescGroupList = New List(Of clsDescriptionGroup)
        DescGroupList = Desc_GetQuestionGroupData(SourceCommon, DescriptionClass, DescGroupList)
        DescriptionClass.DescGroupList.AddRange(DescGroupList)

        ' The fixed Orders 1, 40 and 500 place the overall, grille and mull groups relative to
        ' each other once the list is sorted. For example, the ascending sort puts the overall
        ' group (1) before the grille group (40) and the mull group (500), with container and
        ' question groups falling wherever their own Orders land.
        DescGroup = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)
        DescGroup.Order = 40
        DescGroup = Desc_GetGrilleData(SourceCommon, DescriptionClass, DescGroup)
        DescriptionClass.DescGroupList.Add(DescGroup)

        DescGroup = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)
        DescGroup.Order = 500
        DescGroup = Desc_GetMullData(SourceCommon, DescriptionClass, DescGroup)
        DescriptionClass.DescGroupList.Add(DescGroup)

        ' Only the groups collected so far pass through this loop. Custom groups are appended
        ' after it, so they never receive these overrides, duplicate removal or formatting here.
        For Each DescGroup In DescriptionClass.DescGroupList

            ' The display name starts as the back-end name, so a group with no override shows its
            ' back-end name.
            DescGroup.HeaderDisplayName = DescGroup.HeaderBackEndName

            ' For an additional description, the overrides are looked up by the header back-end
            ' name together with the description class. The main description instead passes the
            ' group itself to the other Desc_OverrideValues overload.
            If DescriptionClass.IsAdditionalDescription Then
                DescGroup.HeaderDisplayName = Desc_OverrideValues("HeaderDisplayName", DescGroup.HeaderDisplayName, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
                DescGroup.LocationPrefix = Desc_OverrideValues("LocationPrefix", DescGroup.LocationPrefix, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            Else
                DescGroup.HeaderDisplayName = Desc_OverrideValues("HeaderDisplayName", DescGroup.HeaderDisplayName, DescGroup, SourceCommon)
                DescGroup.LocationPrefix = Desc_OverrideValues("LocationPrefix", DescGroup.LocationPrefix, DescGroup, SourceCommon)
            End If
            ' The four boolean settings use the same back-end-name lookup in both cases, whichever
            ' description is being built.
            DescGroup.ShowHeaderName = Desc_OverrideSettings("ShowHeaderName", DescGroup.ShowHeaderName, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            DescGroup.ShowLocationPrefix = Desc_OverrideSettings("ShowLocationPrefix", DescGroup.ShowLocationPrefix, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            DescGroup.ShowPrefixOnSingleEntry = Desc_OverrideSettings("ShowPrefixOnSingleEntry", DescGroup.ShowPrefixOnSingleEntry, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            DescGroup.RemoveDuplicates = Desc_OverrideSettings("RemoveDuplicates", DescGroup.RemoveDuplicates, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)

            ' Duplicate removal runs after RemoveDuplicates has been overridden and before
            ' formatting, so the formatted text is built from the filtered entries.
            DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
            DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)

            ' The text and order overrides run after formatting, so they see the finished group
            ' text. An order override can move a group anywhere in the sort that follows the loop.
            DescGroup.FormattedGroupDescription = Desc_OverrideDescriptionGroupText(DescGroup.HeaderBackEndName, DescGroup.FormattedGroupDescription, DescGroup, SourceCommon)
            DescGroup.Order = Desc_OverrideDescriptionGroupOrder(DescGroup.HeaderBackEndName, DescGroup.Order, DescGroup, SourceCommon)

        Next


        ' Custom groups are added after the override loop and before the sort, so they are ordered
        ' together with the built-in groups purely by their Order values.
        FormattedCustomDescGroupList = New List(Of clsDescriptionGroup)
        FormattedCustomDescGroupList = Desc_AddCustomDescriptionGroups(SourceCommon, DescriptionClass, FormattedCustomDescGroupList)
        DescriptionClass.DescGroupList.AddRange(FormattedCustomDescGroupList)

        'Sort them by the .Order property
        DescriptionClass.DescGroupList.Sort(New SortDescGroupByOrder(eSortOrder.Ascending))

        ' The line-item text is assembled from the list after it has been sorted, so group order
        ' in the output follows ascending Order. The result is read back from
        ' FullLineItemDescription on the returned description object.
        DescriptionClass = Desc_BuildLineItemDescription(SourceCommon, DescriptionClass)

        ClassDesc = DescriptionClass.FullLineItemDescription

        Return ClassDesc

    End Function

    ''' <summary>
    ''' Copies the four settings straight onto the list, with no range checks on either length.
    ''' </summary>
    Public Overridable Sub SetDescriptionGroupListProperties(ByVal oList As DescriptionGroupList, ByVal GroupCommonDescription As Boolean, ByVal SortOrder As SortelvoTecum, ByVal DescLength As Integer, ByVal IndentCharLength As Integer)
        oList.GroupCommonDescriptions = GroupCommonDescription
        oList.SortOrder = SortOrder
        oList.DescriptionLength = DescLength
        oList.IndentCharLength = IndentCharLength
    End Sub

#End Region

#Region "Common Overridable Functions"

    ''' <summary>
    ''' update DrawingWindow with extra fields from SaveLineItem for saving in line item
    ''' </summary>
    ''' <param name="SourceCommon"></param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateDetailDrawingsExtraFields(ByVal SourceCommon As AVSACommon)
        'Add dorsheet values under "WindowDrawing"
        Dim oDrawingSections As DrawingSectionList
        ' These three values identify the class function that RunPKLibraryClassFunction runs for
        ' each window to return its drawing sections. The order value is passed through unchanged.
        Dim Function1 As String = "GetDetailDrawings"
        Dim Order1 As Int32 = 220
        Dim oClassName As String = "WindowDrawing"

        ' Every drawing section flagged SaveToLineItem adds one name-value entry to the common's
        ' ExtraFields, with only Name set from the section's DisplayName. Nothing checks for names
        ' already present, so calling this again appends the same names a second time.
        For Each oWindow As AWindow In SourceCommon.Windows
            oDrawingSections = LibraryObject.RunPKLibraryClassFunction(Order1, oClassName, Function1, oWindow)
            For Each oDrawingSection As DrawingSection In oDrawingSections
                If oDrawingSection.SaveToLineItem = True Then
                    'Add line item
                    Dim nv As New clsNameValue
                    nv.Name = oDrawingSection.DisplayName
                    SourceCommon.ExtraFields.Add(nv)
                End If
            Next
        Next
    End Sub

#End Region 'Common Overridable Functions

#Region "Conversion Off"

#Region "Common Overridable Functions"

    ''' <summary>
    ''' Gets the maximum lead time of all the windows of the common.
    ''' </summary>
    ''' <param name="SourceCommon"></param>
    ''' <param name="BaseLeadTime"></param>
    ''' <returns>maximum lead time for the given common</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetLeadTimeCommon(ByVal SourceCommon As AVSACommon, ByVal BaseLeadTime As Int32) As Int32
        ' The result starts at 0, so a common with no windows returns 0 whatever BaseLeadTime is.
        ' A total of BaseLeadTime plus a window's lead time that never exceeds 0 also leaves it at
        ' 0. For example, with a base of 5 and windows at 3 and 7, the result is 12. With a base
        ' of -10 and one window at 4, -6 is not greater than 0, so the result is 0.
        Dim LeadTime As Int32 = 0

        For Each oWindow As AWindow In SourceCommon.Windows
            ' This call must come before the comparison because it is what sets oWindow.LeadTime.
            ' With the base implementation every window ends up at 0, so the result is the larger
            ' of BaseLeadTime and 0 whenever at least one window exists.
            CalculateLeadTimeWindow(oWindow)

            If oWindow.LeadTime + BaseLeadTime > LeadTime Then
                LeadTime = BaseLeadTime + oWindow.LeadTime
            End If
        Next

        Return LeadTime
    End Function

    ''' <summary>
    ''' Calculates the window lead time and stores it in the PurchasingLeadTime
    ''' </summary>
    ''' <param name="SourceWindow">Window for which the lead time is calculated</param>
    ''' <remarks>
    ''' This function should be overridden in a shop and called when doing conversions. Should the lead times differ by panel type,
    ''' also make sure to define a function (see this library's GetPurchasingLeadTimeWindow for an example).
    ''' IMPORTANT: The lead time has to include the purchase lead time.
    ''' </remarks>
    Protected Overridable Sub CalculateLeadTimeWindow(ByVal SourceWindow As AWindow)
        ' The base implementation resets both values to 0. An override is expected to store real
        ' lead times in both properties, and any later reader relies on the values set here.
        SourceWindow.LeadTime = 0
        SourceWindow.PurchasingLeadTime = 0
    End Sub

    ''' <summary>
    ''' Gets the maximum purchasing lead time of all the windows of the common.
    ''' </summary>
    ''' <param name="SourceCommon"></param>
    ''' <returns>maximum lead time for the given common</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetPurchasingLeadTimeCommon(ByVal SourceCommon As AVSACommon) As Int32
        ' Returns the largest PurchasingLeadTime across the windows, with 0 as the floor. For
        ' example, windows at 2, 9 and 4 give 9, while all-negative values or no windows give 0.
        ' The method reads whatever CalculateLeadTimeWindow last stored and does not recalculate
        ' it.
        Dim MaxPurchasingLeadTime As Int32 = 0

        For Each oWindow As AWindow In SourceCommon.Windows
            If oWindow.PurchasingLeadTime > MaxPurchasingLeadTime Then
                MaxPurchasingLeadTime = oWindow.PurchasingLeadTime
            End If
        Next

        Return MaxPurchasingLeadTime
    End Function

#End Region 'Common Overridable Functions

#Region "Room Overridable Functions"

    ''' <summary>
    ''' Gets the lead time and purchase lead time values for a sunroom.
    ''' </summary>
    ''' <param name="Room">The room whose lead time will be determined.</param>
    ''' <param name="LeadTime">The reference parameter that will receive the lead time for the sunroom. Should a value not be found, 0 will be set.</param>
    ''' <param name="PurchasingLeadTime">The reference parameter that will receive the purchase lead time for the sunroom. Should a value not be found, 0 will be set.</param>
    ''' <returns>False if the configuration is not recognize, true if success.</returns>
    ''' <remarks>Override this and code for the configuration settings if the configdb is configured to allow sunrooms to be added.</remarks>
    Public Overridable Function GetSunroomConfigurationLeadTimes(ByVal Room As ARoom, _
                                                                 ByRef LeadTime As Int32, _
                                                                 ByRef PurchasingLeadTime As Int32) As Boolean
        ' Writes the method name to the status log; that is the only action taken here.
        StatusLogging.WriteSimpleLogMessage("<GetSunroomConfigurationLeadTimes>")

    End Function

#End Region 'Room Overridable Functions

#End Region 'Conversion Off

#Region "Performance Rating Calculations"
    ''' <summary>
    ''' Returns a new list of nine definitions, ordered 0 to 8, on every call. Their back-end names
    ''' are the keys the Update methods below use to store values. Every definition shows "-" for
    ''' both not-applicable and not-set.
    ''' </summary>
    Public Overridable Function GetPerformanceRatingDefinitions(ByVal WindowGroup As AWindowGroup) As PerformanceRatingDefinitionList

        Dim WorkingRatingList As New PerformanceRatingDefinitionList

        Dim workingDefinition As PerformanceRatingDefinition

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            ' Definitions with no translated description reuse the back-end name for both the
            ' description and the display name.
            .BackendName = "U-Value"
            .Description = .BackendName
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 0
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "SHGC"
            ' The description is looked up through DataAccess using the message number, and the
            ' literal text is passed alongside it. The display name remains the short back-end
            ' name.
            .Description = DataAccess.GetStandardPKMessageTranslation(3001, "Solar Heat Gain Coefficient")
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 1
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "VT"
            .Description = DataAccess.GetStandardPKMessageTranslation(3002, "Visible Transmittance")
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 2
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "AL"
            .Description = DataAccess.GetStandardPKMessageTranslation(3003, "Air Leakage")
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 3
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "CR"
            .Description = DataAccess.GetStandardPKMessageTranslation(3004, "Condensation Resistance")
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 4
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            ' DP+ and DP- hold the two separate values, while DP below holds the combined text
            ' that the DP update methods build.
            .BackendName = "DP+"
            .Description = .BackendName
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 5
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "DP-"
            .Description = .BackendName
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 6
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "DP"
            .Description = .BackendName
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 7
            ' DP is the only definition with LineItemBrochure visibility; every other definition
            ' uses IntegratedPacketSubReport.
            .Visibility = PerformanceRatingDefinitionVisibility.LineItemBrochure
        End With
        WorkingRatingList.Add(workingDefinition)

        workingDefinition = New PerformanceRatingDefinition
        With workingDefinition
            .BackendName = "CPD"
            .Description = .BackendName
            .DisplayName = .BackendName
            .NotApplicableValue = "-"
            .NotSetValue = .NotApplicableValue
            .Order = 8
            .Visibility = PerformanceRatingDefinitionVisibility.IntegratedPacketSubReport
        End With
        WorkingRatingList.Add(workingDefinition)

        Return WorkingRatingList

    End Function

    ''' <summary>
    ''' Empty in this class, so unless a subclass overrides it, no rating values are produced from
    ''' the definitions.
    ''' </summary>
    Public Overridable Sub GeneratePerformanceRatingValues(ByVal Definitions As PerformanceRatingDefinitionList, ByVal Common As VSACommon)

    End Sub

    ''' <summary>
    ''' Writes DP+, DP- and the combined DP value into the window's rating collection. If the window
    ''' or its collection is Nothing, the method returns without doing anything. An existing entry
    ''' has only DisplayTextValue and NotSet changed, leaving NotApplicable and Type as they were. A
    ''' missing entry is created with NotApplicable False and the value type set.
    ''' </summary>
    Public Overridable Sub UpdateWindowPerformanceRatingDPValues(ByVal window As AWindow, ByVal DPPostive As Single, ByVal DPNegative As Single)

        If window Is Nothing Then Return
        If window.PerformanceRatingValues Is Nothing Then Return

        Dim workingRatingValue As PerformanceRatingValue = Nothing

        Dim displayValueBoth As String = String.Empty

        ' Entries are found and indexed by back-end name, the same string used as
        ' DefinitionBackendName when an entry is created.
        If window.PerformanceRatingValues.Contains("DP+") Then
            window.PerformanceRatingValues("DP+").DisplayTextValue = DPPostive.ToString()
            ' A value of exactly -1 marks the rating as not set, but its text is still stored, so
            ' the display text reads "-1".
            window.PerformanceRatingValues("DP+").NotSet = DPPostive.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP+"
            workingRatingValue.DisplayTextValue = DPPostive.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPPostive.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If window.PerformanceRatingValues.Contains("DP-") Then
            window.PerformanceRatingValues("DP-").DisplayTextValue = DPNegative.ToString()
            window.PerformanceRatingValues("DP-").NotSet = DPNegative.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP-"
            workingRatingValue.DisplayTextValue = DPNegative.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPNegative.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        ' The combined text is "+" followed by the positive value, then "-" followed by the
        ' negative one. For example, 50 and 35 give "+50-35", and -1 and 35 give "+-1-35".
        ' Single.ToString uses the current culture, so 1.5 may appear as "1,5".
        displayValueBoth = "+" & DPPostive.ToString() & "-" & DPNegative.ToString()

        If window.PerformanceRatingValues.Contains("DP") Then
            window.PerformanceRatingValues("DP").DisplayTextValue = displayValueBoth
            ' The combined value counts as not set only when both inputs are -1. With just one of
            ' them at -1, it is still shown as set.
            window.PerformanceRatingValues("DP").NotSet = (DPPostive.Equals(-1.0F) AndAlso DPNegative.Equals(-1.0F))
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP"
            workingRatingValue.DisplayTextValue = displayValueBoth
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPPostive.Equals(-1.0F) AndAlso DPNegative.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

    End Sub
    ''' <summary>
    ''' Applies the same update-or-create pattern to six ratings, each keyed by its back-end name
    ''' from GetPerformanceRatingDefinitions. For the numeric values, -1 marks the rating as not
    ''' set. For example, a UValue of 0.3 is stored as the text "0.3" with NotSet False.
    ''' </summary>
    Public Overridable Sub UpdateWindowPerformanceRatingNFRCValues(ByVal window As AWindow, ByVal UValue As Single, ByVal SHGC As Single, ByVal CR As Single, ByVal VT As Single, ByVal AL As Single, ByVal CPD As String)

        If window Is Nothing Then Return
        If window.PerformanceRatingValues Is Nothing Then Return

        Dim workingRatingValue As PerformanceRatingValue = Nothing

        If window.PerformanceRatingValues.Contains("U-Value") Then
            window.PerformanceRatingValues("U-Value").DisplayTextValue = UValue.ToString()
            window.PerformanceRatingValues("U-Value").NotSet = UValue.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "U-Value"
            workingRatingValue.DisplayTextValue = UValue.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = UValue.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If window.PerformanceRatingValues.Contains("SHGC") Then
            window.PerformanceRatingValues("SHGC").DisplayTextValue = SHGC.ToString()
            window.PerformanceRatingValues("SHGC").NotSet = SHGC.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "SHGC"
            workingRatingValue.DisplayTextValue = SHGC.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = SHGC.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If window.PerformanceRatingValues.Contains("CR") Then
            window.PerformanceRatingValues("CR").DisplayTextValue = CR.ToString()
            window.PerformanceRatingValues("CR").NotSet = CR.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "CR"
            workingRatingValue.DisplayTextValue = CR.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = CR.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If window.PerformanceRatingValues.Contains("VT") Then
            window.PerformanceRatingValues("VT").DisplayTextValue = VT.ToString()
            window.PerformanceRatingValues("VT").NotSet = VT.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "VT"
            workingRatingValue.DisplayTextValue = VT.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = VT.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If window.PerformanceRatingValues.Contains("AL") Then
            window.PerformanceRatingValues("AL").DisplayTextValue = AL.ToString()
            window.PerformanceRatingValues("AL").NotSet = AL.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "AL"
            workingRatingValue.DisplayTextValue = AL.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = AL.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

        ' CPD is already text, so it is stored as given. It counts as not set when it is Nothing
        ' or empty, rather than by any sentinel value.
        If window.PerformanceRatingValues.Contains("CPD") Then
            window.PerformanceRatingValues("CPD").DisplayTextValue = CPD
            window.PerformanceRatingValues("CPD").NotSet = String.IsNullOrEmpty(CPD)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "CPD"
            workingRatingValue.DisplayTextValue = CPD.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = String.IsNullOrEmpty(CPD)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            window.PerformanceRatingValues.Add(workingRatingValue)
        End If

    End Sub

    ''' <summary>
    ''' Empty in this class; the extra field is ignored unless a subclass overrides this method.
    ''' </summary>
    Public Overridable Sub UpdateWindowPerformanceRatingNFRCValuesExtraField(ByVal window As AWindow, ByVal ExtraField As String)


    End Sub

    ''' <summary>
    ''' Mirrors the window DP update but writes into the common's own collection. The windows'
    ''' values are not read or changed, so the common and each window hold independent DP entries.
    ''' </summary>
    Public Overridable Sub UpdateCommonPerformanceRatingDPValues(ByVal common As VSACommon, ByVal DPPostive As Single, ByVal DPNegative As Single)


        If common Is Nothing Then Return
        If common.PerformanceRatingValues Is Nothing Then Return

        Dim workingRatingValue As PerformanceRatingValue = Nothing

        Dim displayValueBoth As String = String.Empty

        If common.PerformanceRatingValues.Contains("DP+") Then
            common.PerformanceRatingValues("DP+").DisplayTextValue = DPPostive.ToString()
            common.PerformanceRatingValues("DP+").NotSet = DPPostive.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP+"
            workingRatingValue.DisplayTextValue = DPPostive.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPPostive.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            common.PerformanceRatingValues.Add(workingRatingValue)
        End If

        If common.PerformanceRatingValues.Contains("DP-") Then
            common.PerformanceRatingValues("DP-").DisplayTextValue = DPNegative.ToString()
            common.PerformanceRatingValues("DP-").NotSet = DPNegative.Equals(-1.0F)
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP-"
            workingRatingValue.DisplayTextValue = DPNegative.ToString()
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPNegative.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            common.PerformanceRatingValues.Add(workingRatingValue)
        End If

        ' The text is built the same way as for a window. For example, 20 and 15 give "+20-15",
        ' and the combined value is marked not set only when both are -1.
        displayValueBoth = "+" & DPPostive.ToString() & "-" & DPNegative.ToString()
        If common.PerformanceRatingValues.Contains("DP") Then
            common.PerformanceRatingValues("DP").DisplayTextValue = displayValueBoth
            common.PerformanceRatingValues("DP").NotSet = (DPPostive.Equals(-1.0F) AndAlso DPNegative.Equals(-1.0F))
        Else
            workingRatingValue = New PerformanceRatingValue
            workingRatingValue.DefinitionBackendName = "DP"
            workingRatingValue.DisplayTextValue = displayValueBoth
            workingRatingValue.NotApplicable = False
            workingRatingValue.NotSet = DPPostive.Equals(-1.0F) AndAlso DPNegative.Equals(-1.0F)
            workingRatingValue.Type = PerformanceRatingValueType.PerformanceRatingValue
            common.PerformanceRatingValues.Add(workingRatingValue)
        End If
    End Sub


#End Region

End Class
