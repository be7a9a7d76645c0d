Imports System.Data.OleDb
Imports System.Math
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.Tables
Imports ZALDETIA.Constants
Imports ZALDETIA.Formulas
Imports ZALDETIA.Functions
Imports TormeVex
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Services
Imports ZALDETIA.Widgets
Imports ZALDETIA.Debug

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Private to Class Common"


    ''' <summary>
    ''' Returns True only when the chosen finish is not painted, at least one matching BOM group
    ''' exists, and no part in it has "Stock Part" set to "No". Only one group type is checked,
    ''' picked by which finish answer is non-empty.
    ''' </summary>
    Private Function CheckIfStockWoodParts(ByVal Common As Object) As Boolean

        Dim ComponentColorValue, HeadJambFinish As String
        Dim IsStockPart As Boolean = True
        Dim ExtensionJambFlag As Boolean = False

        ' Both answers come from the first window only.
        ComponentColorValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True)
        HeadJambFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True)

        'Check to see if current parts are Examples

        'first check interior casings
        'then check bow/bay accessory parts
        'if either has a part that can be made from part wizards, then tag the window as having stock wood parts

        Dim AddExtensionJambsBomParts As MultilevelBom 'fix for Interior casings to remove just the case name/rail parts when parts are stock
        Dim AddExtensionJambsPart As MultilevelBomPart

        Dim AddBowBayBomParts As MultilevelBom
        Dim AddBowBayPart As MultilevelBomPart

        '20080430 - No Stock parts if painted
        If Not ComponentColorValue = "" Then
            If ComponentColorValue.Contains("Painted") Then Return False

            For Each AddExtensionJambsBomParts In Common.multilevelBOM

                If AddExtensionJambsBomParts.Name = "Interior Casing/Accessories" Then
                    For Each AddExtensionJambsPart In AddExtensionJambsBomParts.Parts
                        ' A part with no "Stock Part" instruction counts as stock, and the
                        ' Nothing test keeps .Value from being read on a missing instruction.
                        If Not AddExtensionJambsPart.Instructions("Stock Part") Is Nothing AndAlso AddExtensionJambsPart.Instructions("Stock Part").Value = "No" Then
                            Return False
                        End If
                    Next
                    ' Set even when the group has no parts, so an empty group still counts as
                    ' stock.
                    ExtensionJambFlag = True
                End If

            Next

        ElseIf Not HeadJambFinish = "" Then
            If HeadJambFinish.Contains("Painted") Then Return False

            'now check bow bay parts
            For Each AddBowBayBomParts In Common.multilevelBOM

                If AddBowBayBomParts.Name = "Bow/Bay Accessories" Then
                    For Each AddBowBayPart In AddBowBayBomParts.Parts
                        If Not AddBowBayPart.Instructions("Stock Part") Is Nothing AndAlso AddBowBayPart.Instructions("Stock Part").Value = "No" Then
                            Return False
                        End If
                    Next
                    ExtensionJambFlag = True
                End If

            Next
        End If

        If Not ExtensionJambFlag Then   'would only be false if they are not using them
            Return False
        Else
            ' IsStockPart is never changed, so this is always True.
            Return IsStockPart
        End If

    End Function

#End Region

End Class
