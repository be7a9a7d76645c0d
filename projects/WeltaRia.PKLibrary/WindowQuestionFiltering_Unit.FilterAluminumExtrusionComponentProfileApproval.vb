' Two filters set the visibility, locking and values of the approval questions for extrusion
' component parts: one for a profile typed in by hand, one for a radius. Each exits at once if any
' of its question objects is Nothing. Each then reads answers from the "Extrusion Component Parts"
' section through GetQuestionCurrentBackEndValue and branches on CC_IsInternal. Internal users see
' the approval question and, on "Yes", get an approver stamp and editable comments. Other users
' only see locked approver and comments once approval is "Yes". Both filters finish by validating
' every question they were given.
Option Strict Off
Option Explicit On

Imports System
Partial Public Class WindowQuestionFiltering_Unit
	Inherits VSAPKLibrary

	''' <summary>
	''' Handles the profile approval. Every question argument must be non-Nothing, or nothing is
	''' changed and nothing is validated.
	''' </summary>
	Private Sub FilterAluminumExtrusionComponentProfileApproval(ByVal SourceWindow As WeltaRia.AWindow, ByRef ComponentProfileEntry As WeltaRia.Question, ByRef ComponentProfilePartApproval As WeltaRia.Question, ByRef ComponentProfilePartApprovedBy As WeltaRia.Question, ByRef ComponentProfilePartApprovalComments As WeltaRia.Question, ByRef ComponentProfilePartListPrice As WeltaRia.Question, ByVal ComponentProfilePartLeadTime As WeltaRia.Question)
		Dim ExtrusionComponentProfileEntryValue As String
		Dim PKProfileDatastring As String
		Dim AlreadyApproved As String
		Dim SA() As String
		Dim PKProfileAttribute As String
		Dim partnumber As String
		Dim approverCombo As String
		Dim approvername As String
		Dim ExtrusionType As String
		Dim distributorpartnumber As String
		Dim PKPartNumberApproval As String
		
		If ComponentProfileEntry Is Nothing Then Exit Sub
		If ComponentProfilePartApproval Is Nothing Then Exit Sub
		If ComponentProfilePartApprovedBy Is Nothing Then Exit Sub
		If ComponentProfilePartApprovalComments Is Nothing Then Exit Sub
		If ComponentProfilePartListPrice Is Nothing Then Exit Sub
		If ComponentProfilePartLeadTime Is Nothing Then Exit Sub
		
		' Only the "Enter Profile" entry type shows approval controls; any other value skips
		' straight to validation.
		ExtrusionComponentProfileEntryValue = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile Entry Type", True, "")
		
		If ExtrusionComponentProfileEntryValue = "Enter Profile" Then
			
			PKProfileAttribute = ComponentProfileEntry.CurrentStringValue.ToString
			
			' AlreadyApproved stays "No" unless the profile data yields a type prefix equal to the
			' entered attribute.
			AlreadyApproved = "No"
			If PKProfileAttribute <> "" Then
				ExtrusionType = ""
				
				PKProfileDatastring = ""
				PKProfileDatastring = PKProfileData(SourceWindow, PKProfileAttribute)
				
				' The profile data is split on "|", and field 1 is taken as the part number.
				' UBound(SA) > 0 needs at least two fields, so an empty or single-field result
				' leaves the profile unapproved.
				SA = Split(PKProfileDatastring, "|")
				If UBound(SA) > 0 Then
					
					partnumber = Trim(SA(1))
					distributorpartnumber = Trim(SA(1))
					If partnumber <> "UNKNOWN" And partnumber <> "" Then
						
						' If the sixth character is a dash, the type is the first four characters
						' and the part number starts at the eighth. If the seventh character is a
						' dash, the type is five characters and the part number starts at the
						' ninth. Otherwise ExtrusionType stays empty, which can't equal the
						' non-empty attribute.
						If Mid(partnumber, 6, 1) = "-" Then
							
							partnumber = Mid(partnumber, 8)
							
							ExtrusionType = Mid(distributorpartnumber, 1, 4)
						ElseIf Mid(partnumber, 7, 1) = "-" Then 
							
							partnumber = Mid(partnumber, 9)
							
							ExtrusionType = Mid(distributorpartnumber, 1, 5)
						End If
						
						If ExtrusionType = ComponentProfileEntry.CurrentStringValue Then
							
							AlreadyApproved = "Yes"
							
						End If
					End If
				End If
			End If
			
			approverCombo = ""
			' A matched profile still counts as unapproved when this attribute lookup returns an
			' empty string, so the approval controls are shown again.
			If AlreadyApproved = "Yes" Then approverCombo = PK_LookupAttribute(SourceWindow, "396", PKProfileAttribute, "-", "-")
			
			If AlreadyApproved = "No" Or approverCombo = "" Then
				
				
				' The internal branch reads the approval with True as the fourth argument, and the
				' external branch reads it with False.
				If CC_IsInternal(SourceWindow) Then
					
					ComponentProfilePartApproval.Visible = True
					
					PKPartNumberApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile Part Approval", True, "")
					
					If Not ComponentProfilePartApprovedBy Is Nothing Then
						
						approvername = ComponentProfilePartApprovedBy.CurrentStringValue
						
						If PKPartNumberApproval = "Yes" Then
							
							' The approver field is locked because it is only filled by the stamp
							' below, while the internal user can still edit the comments.
							ComponentProfilePartApprovedBy.Visible = True
							ComponentProfilePartApprovedBy.Locked = True
							ComponentProfilePartApprovedBy.CommonLocked = 0
							
							' The user/time stamp is written only when the field is empty, so
							' running the filter again keeps the first stamp.
							If approvername = "" Then ComponentProfilePartApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
							
							ComponentProfilePartApprovalComments.Visible = True
							ComponentProfilePartApprovalComments.Locked = False
							ComponentProfilePartApprovalComments.CommonLocked = 1
							
							
							ComponentProfilePartListPrice.Visible = True
							ComponentProfilePartLeadTime.Visible = True
							
						ElseIf PKPartNumberApproval = "No" Then 
							
							' Answering "No" clears the stamp, so a later "Yes" writes a fresh
							' one.
							ComponentProfilePartApprovedBy.CurrentStringValue = ""
							
						End If
						
					End If
					
				Else
					
					' Non-internal users only see the approver and comments, both locked, and
					' never see list price or lead time from this code.
					PKPartNumberApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile Part Approval", False, "")
					
					If PKPartNumberApproval = "Yes" Then
						
						ComponentProfilePartApprovedBy.Visible = True
						ComponentProfilePartApprovedBy.Locked = True
						ComponentProfilePartApprovedBy.CommonLocked = 0
						
						ComponentProfilePartApprovalComments.Visible = True
						ComponentProfilePartApprovalComments.Locked = True
						ComponentProfilePartApprovalComments.CommonLocked = 0
						
						
						
					End If
					
				End If
				
			End If
			
		End If
		
		' These calls run on every path past the Nothing checks, including when no branch above
		' changed anything.
		ValidateCurrentQuestion(ComponentProfilePartApproval, Nothing)
		ValidateCurrentQuestion(ComponentProfilePartApprovedBy, Nothing)
		ValidateCurrentQuestion(ComponentProfilePartApprovalComments, Nothing)
		ValidateCurrentQuestion(ComponentProfilePartListPrice, Nothing)
		ValidateCurrentQuestion(ComponentProfilePartLeadTime, Nothing)
	End Sub
	
	''' <summary>
	''' Applies the same internal/external approval rules as the profile filter, but is gated only
	''' on the "Radius" answer being "Yes", with no profile lookup.
	''' </summary>
	Private Sub FilterAluminumExtrusionRadiusApproval(ByVal SourceWindow As WeltaRia.AWindow, ByRef AluminumExtrusionRadiusApproval As WeltaRia.Question, ByRef AluminumExtrusionRadiusApprovedBy As WeltaRia.Question, ByRef AluminumExtrusionRadiusApprovalComments As WeltaRia.Question, ByRef AluminumExtrusionRadiusListAddon As WeltaRia.Question, ByRef AluminumExtrusionRadiusLeadTime As WeltaRia.Question)
		Dim ComponentPartRadius As String
		Dim ComponentPartApproval As String
		Dim approvername As String
		
		If AluminumExtrusionRadiusApproval Is Nothing Then Exit Sub
		If AluminumExtrusionRadiusApprovedBy Is Nothing Then Exit Sub
		If AluminumExtrusionRadiusApprovalComments Is Nothing Then Exit Sub
		If AluminumExtrusionRadiusListAddon Is Nothing Then Exit Sub
		If AluminumExtrusionRadiusLeadTime Is Nothing Then Exit Sub
		
		' Any Radius answer other than "Yes" leaves all radius approval questions untouched before
		' validation.
		ComponentPartRadius = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Radius", True, "")
		
		If ComponentPartRadius = "Yes" Then
			
			If CC_IsInternal(SourceWindow) Then
				
				AluminumExtrusionRadiusApproval.Visible = True
				
				ComponentPartApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Aluminum Extrusion Radius Approval", True, "")
				
				If Not AluminumExtrusionRadiusApprovedBy Is Nothing Then
					
					approvername = AluminumExtrusionRadiusApprovedBy.CurrentStringValue
					
					If ComponentPartApproval = "Yes" Then
						
						AluminumExtrusionRadiusApprovedBy.Visible = True
						AluminumExtrusionRadiusApprovedBy.Locked = True
						AluminumExtrusionRadiusApprovedBy.CommonLocked = 0
						
						' As with the profile, the stamp is kept once set and is replaced only
						' after a "No" clears it.
						If approvername = "" Then AluminumExtrusionRadiusApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
						
						AluminumExtrusionRadiusApprovalComments.Visible = True
						AluminumExtrusionRadiusApprovalComments.Locked = False
						AluminumExtrusionRadiusApprovalComments.CommonLocked = 1
						
						AluminumExtrusionRadiusListAddon.Visible = True
						
						AluminumExtrusionRadiusLeadTime.Visible = True
						
					ElseIf ComponentPartApproval = "No" Then 
						
						AluminumExtrusionRadiusApprovedBy.CurrentStringValue = ""
						
					End If
				End If
				
			Else
				
				' This uses the same read as the internal branch but with False as the fourth
				' argument. A "Yes" shows the approver and comments locked and leaves the add-on
				' and lead time hidden.
				ComponentPartApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Aluminum Extrusion Radius Approval", False, "")
				
				If ComponentPartApproval = "Yes" Then
					
					AluminumExtrusionRadiusApprovedBy.Visible = True
					AluminumExtrusionRadiusApprovedBy.Locked = True
					AluminumExtrusionRadiusApprovedBy.CommonLocked = 0
					
					AluminumExtrusionRadiusApprovalComments.Visible = True
					AluminumExtrusionRadiusApprovalComments.Locked = True
					AluminumExtrusionRadiusApprovalComments.CommonLocked = 0
					
					
				End If
				
			End If
			
		End If
		
		' Validation always covers all five radius questions, whether or not a radius was chosen.
		ValidateCurrentQuestion(AluminumExtrusionRadiusApproval, Nothing)
		ValidateCurrentQuestion(AluminumExtrusionRadiusApprovedBy, Nothing)
		ValidateCurrentQuestion(AluminumExtrusionRadiusApprovalComments, Nothing)
		ValidateCurrentQuestion(AluminumExtrusionRadiusListAddon, Nothing)
		ValidateCurrentQuestion(AluminumExtrusionRadiusLeadTime, Nothing)
	End Sub
	
End Class
