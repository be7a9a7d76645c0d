Option Strict Off
Option Explicit On

Imports WeltaRia.CoreEnumerations
Imports WeltaRia
Imports System.Collections.Generic
Imports System.Linq

Imports WeltaRia.PKLibrary.SharedLibrary

Imports ZALDETIA.Interfaces.DataAccess

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    Public Sub New()
        MyBase.new()
    End Sub

    'Inserting Get Limitations Function
    Public Overrides Function GetAvailableLimitations(ByVal common As VSACommon) As LimitationMetaDataList
        Dim limits As LimitationMetaDataList = MyBase.GetAvailableLimitations(common)
        Return limits
    End Function

    'Inserting Set Limitations Stop Types Function
    Public Overrides Sub SetLimitationStopTypes(ByVal oLimits As LimitationList, ByVal oCommon As AVSACommon)


    End Sub

    'Inserting Calculate Unit rating Limitations code
    Public Overrides Sub CalculateUnitRatingLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindow As AWindow)

        Dim performanceGroup As QuestionGroup = Nothing
        Dim specifyPGRatingQuestion As Question = Nothing


        'Change group name from High Performance to Performance, but there is no alternate, backup option, the 
        'Assignment below falls thru and the Specify PG Rating logic is skipped.  This is assuming that all
        'requirements fall into the category of Specify PG rating
        performanceGroup = SourceWindow.QuestionGroups("Performance")
        ' Cleared here so the question stays Nothing whenever the Performance group is missing.
        specifyPGRatingQuestion = Nothing

        If (performanceGroup IsNot Nothing) Then
            specifyPGRatingQuestion = performanceGroup.Questions("Specify Desired PG Rating")

        End If
        ' The base unit rating limitations run only if the Performance group holds a PG rating
        ' question whose answer is not "No", and never for the excluded series; a missing group or
        ' question skips them.
        If SourceWindow.SeriesName <> "VistaLuxe Collection AL" AndAlso specifyPGRatingQuestion IsNot Nothing AndAlso specifyPGRatingQuestion.CurrentAnswerBackendName <> "No" Then
            MyBase.CalculateUnitRatingLimitations(SourceCommon, SourceWindow)
        End If

    End Sub
    'Inserting Calculate Custom Limitations code
    Public Overrides Function CalculateCustomLimitation(ByVal SourceMetaLimitation As SharedLibrary.LimitationMetaData, ByRef ReturnLimitation As WeltaRia.Limitations) As Boolean
        Dim returnValue As Boolean = MyBase.CalculateCustomLimitation(SourceMetaLimitation, ReturnLimitation)

        Return returnValue

    End Function

    'Screen matching and Alignment check
    Protected Overrides Function ValidateWindowAlignment(ByVal SourceWindowGroup As AWindowGroup, ByVal TooClose As Single) As LimitationList

        ' Returning an empty list means this check adds no alignment limitations of its own.
        Return New LimitationList

    End Function

    Protected Overrides Function ValidateWindowAlignmentForOverhang(ByVal SourceWindowGroup As AWindowGroup, ByVal TooClose As Single) As LimitationList

        Return New LimitationList

    End Function

    'Inserting Modify ADP Limitations message intercept
    Public Overrides Sub ModifyADPLimitation(ByVal SourceLimitation As WeltaRia.Limitations, ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceCommon As WeltaRia.AVSACommon)
        MyBase.ModifyADPLimitation(SourceLimitation, SourceWindow, SourceCommon)

        '06/03/2014  Parts Only Product Line - Suppress limitation - Took Calcifier out { IsLimitationSuppressed, & BlockLimit}
        '¦   Parts window will have no accessories and therefore will mrror behavior of the separate, square parts that can be construed as windows based on their
        '¦   components. --> Handle Product code switch on parts codes in getting the 4th character for the type.
        '¦   Book IDs can be ambiguous so Connections with proper postions and product codes are safer.
        Dim SourceWindow_Parent As AWindow = CSSharedFunctions.GetParentWindow(SourceWindow, SubUnitTypes.None)
        Dim blnIsPartsOnly As Boolean = CSSharedFunctions.CC_IsPartsOnly(SourceWindow_Parent)

        If blnIsPartsOnly = True Then
            ' The message is blanked rather than the limitation removed, so parts-only orders show
            ' no text for it.
            SourceLimitation.Message = ""
        End If
        '06/03/2014  Parts Only Product Line - end of modifications.

    End Sub

    'Inserting Calculate Limitations Method
    Public Overrides Sub CalculateLimitations(ByVal common As VSACommon)

        'Clear all Warning/Error List for all windows
        For Each w As Window In common.Windows
            ' Clearing every window first keeps errors from an earlier run from carrying over into
            ' this one.
            w.LimitationErrors.Clear()
        Next


        'Call VistaMax interoperability validations
        MyBase.CalculateLimitations(common)

        'Draw 
        common.DrawMe()

        'First, validate Base Limitations for Assemblies (and Window level for 1-Pc/Known Window)
        Dim strOverrideSize As String = "None Required"
        ' Runs first because it rewrites the base alignment messages and may set strOverrideSize,
        ' which the later steps receive.
        CalculateLimitations_ValidateBase(common, strOverrideSize)

        'Get the SMG, and break user into 3 categories
        Dim group As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
        Dim blnIsInternalOptionsAuthorized As Boolean = CSSharedFunctions.IsUserAuthorized_InternalOptions(Me.UserObject)
        Dim strUserName As String = ""
        ' With no user object the name stays an empty string.
        If UserObject IsNot Nothing Then strUserName = UserObject.UserName.ToString

        'Inserted Version 8+ Limitations calls 
        CalculateLimitations_Parts(common, strOverrideSize)
        CalculateLimitations_RadiusGeo(common, strOverrideSize)

        'Start calling LA Limitations
        CalculateLimitations_Screen(common, strOverrideSize)
        CalculateLimitations_PerformanceAndRatings(common, strOverrideSize)
        CalculateLimitations_Sash(common, strOverrideSize)
        CalculateLimitations_FrameAndUnit(common, group, strOverrideSize) 'Frame & Unit
        CalculateLimitations_HardwareAccessories(common, group, strOverrideSize) 'Liting & Accessories
        CalculateLimitations_SpeciesFinishColor(common, strOverrideSize)     'Species-Finish-Color
        CalculateLimitations_CasingJambsTrimSills(common, strOverrideSize)
        CalculateLimitations_MullsAndMulling(common, group, strOverrideSize)

        'Begin calling Complete Limitations
        CalculateLimitations_Glass(common, group, strOverrideSize)
        CalculateLimitations_ValidateUserEnteredValues(common)
        CalculateLimitations_PanelAutomation(common, strOverrideSize)
        CalculateLimitations_WindowDimensions(common, strOverrideSize)

        'Lite Divisions
        CalculateLimitations_LiteDivisions(common, strOverrideSize)

        ' Runs after every step that is given strOverrideSize, so it sees the final value.
        CalculateLimitations_ValidateOverrideSize(common, strOverrideSize)

        ValidateApproval(common)

        'Debugging
        CalculateLimitations_DebugAndTesting(common)

        'Reset steps
        If CSSharedFunctions.CC_ResetAllowed(common.Windows(0)) = True Then
            ' Descriptions are regenerated last so they reflect the final configuration, and only
            ' when the first window allows a reset.
            Me.LibraryObject.RunPKLibraryClassFunction(230, "Description", "GenerateDescriptions", New Object() {common})

        End If

    End Sub
    Private Sub CalculateLimitations_ValidateBase(ByVal common As VSACommon, ByRef strOverrideSize As String)

        'Need to convert assembly error to custom error respectivitively
        Dim bln As Boolean = False
        For Each limErr As Limitations In common.LimitationErrors
            ' The match depends on the exact trailing wording, so any change to that text stops
            ' the conversion.
            If limErr.Message.EndsWith("are not quite aligned. Verify their dimensions.") OrElse _
                    limErr.Message.EndsWith("are not aligned. Verify their dimensions.") Then
                ' Only the trailing sentence is replaced, e.g. "A and B are not aligned. Verify
                ' their dimensions." keeps "A and B are not aligned." and gains the "Sizing
                ' Limitation: " prefix and the approval sentence.
                limErr.Message = "Sizing Limitation: " & Replace(limErr.Message, "Verify their dimensions.", "The availability and price of this size will not be guaranteed until reviewed and approved by Milenix.")
                bln = True
            End If
        Next
        If bln Then
            ' Called for its effect on strOverrideSize; the last entry of the list is dropped
            ' right after.
            AddWindowLimitation_Sizing_Overrideable("Delete", common, strOverrideSize)
            'Remove Paradigm message
            common.LimitationErrors.RemoveAt(common.LimitationErrors.Count - 1)
        End If

        ' Walking backwards lets RemoveAt run without shifting entries that have not yet been
        ' checked.
        For index As Integer = common.LimitationErrors.Count - 1 To 0 Step -1
            If common.LimitationErrors(index).Message = "" Then
                common.LimitationErrors.RemoveAt(index)
            End If
        Next


    End Sub

End Class
