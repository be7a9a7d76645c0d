' Decides, for each named property, whether this drawing parametric's own value no longer matches
' a linked dimension, question or assigned item, so that a sync is needed. Each of the three check
' methods first calls its OnDeterminingSyncingRequired hook with an implemented flag and a result
' value. When the flag comes back True, the hook's value is returned and the built-in rules below
' are skipped. The built-in numeric checks treat differences of up to 0.001 as equal.
' GenerateComponentsFromShape forwards the current Shape to its overload.
Imports ZALDETIA.ComputationEngine.PK
Imports ZALDETIA.DataAccessLayer.PK
Imports ZALDETIA.Foundation.Core
Imports ZALDETIA.Foundation.Core.PK
Imports WeltaRia.ShapePacks
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports Microsoft.Win32

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric, INotifyPropertyChanged

    ''' <summary>
    ''' Returns True when the property named by PropertyName disagrees with TargetDimension. Names
    ''' that match no case, and cases whose checks pass, reach the final return and yield False.
    ''' </summary>
    Protected Overridable Function IsSyncRequiredForDimension(PropertyName As String, TargetDimension As Dimension) As Boolean
        ' Never assigned, so the final return gives the Boolean default, False.
        Dim returnval As Boolean
        'default to not implemented
        Dim bIsImplemented As Boolean = False
        ' Both flags start False, so a hook that sets nothing leaves the built-in rules in force.
        Dim bActualValue As Boolean = False

        ' A hook that sets bIsImplemented decides the result alone, even for names that also have
        ' a built-in rule below.
        OnDeterminingSyncingRequiredForDimension(PropertyName, TargetDimension, bIsImplemented, bActualValue)
        If bIsImplemented Then
            Return bActualValue
        End If

        Select Case PropertyName
            Case "Width"
                ' Example: Width 36.0 against a dimension value of 36.0005 differs by 0.0005, so
                ' no sync. Against 36.002 the difference is 0.002, so a sync is reported. A
                ' difference of exactly 0.001 is not over the tolerance.
                If Math.Abs(Width - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "Height"
                If Math.Abs(Height - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "ShortSide"
                If Math.Abs(ShortSide - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "HeadLength"
                If Math.Abs(HeadLength - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "Radius"
                If Math.Abs(Radius - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "MinorRadius"
                If Math.Abs(MinorRadius - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            Case "MajorRadius"
                If Math.Abs(MajorRadius - TargetDimension.Value) > 0.001 Then
                    Return True
                End If
            ' Both axis names report a sync on every call without comparing any value.
            Case "X-Axis"
                Return True
            Case "Y-Axis"
                Return True
            ' Maps the width measurement's sizing method to the answer the dimension should hold:
            ' Standard expects "No", Fixed expects "Yes - Fixed" and Proportional expects "Yes -
            ' Proportional". A missing answer or any other backend name reports a sync. With no
            ' measurement info, or any other sizing method, the result is False.
            Case "Hold Width"
                If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                    Dim sizingMethod As MeasurementSizingMethods = GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod
                    Select Case sizingMethod
                        Case MeasurementSizingMethods.Standard
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "No" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        Case MeasurementSizingMethods.Fixed
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "Yes - Fixed" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        Case MeasurementSizingMethods.Proportional
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "Yes - Proportional" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                    End Select
                End If
            ' Same mapping as Hold Width, but driven by the height measurement's sizing method.
            Case "Hold Height"
                If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                    Dim sizingMethod As MeasurementSizingMethods = GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod
                    Select Case sizingMethod
                        Case MeasurementSizingMethods.Standard
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "No" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        Case MeasurementSizingMethods.Fixed
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "Yes - Fixed" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        Case MeasurementSizingMethods.Proportional
                            If TargetDimension.CurrentAnswer IsNot Nothing Then
                                If TargetDimension.CurrentAnswer.BackendName <> "Yes - Proportional" Then
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                    End Select
                End If
            ' Lock Width and Lock Height have empty bodies; VB cases do not fall through, so both
            ' end as False.
            Case "Lock Width"
            Case "Lock Height"
            Case "Shape"
                ' Shape is only checked when the item is a window group, by comparing string
                ' forms. A Nothing answer gives False, and other assigned types reach the final
                ' False.
                Select Case AssignedType
                    Case ADPAssignedItemTypes.WindowGroup
                        If (TargetDimension.CurrentAnswer IsNot Nothing) AndAlso Shape.ToString() <> TargetDimension.CurrentAnswer.ToString Then
                            Return True
                        End If
                        Return False
                End Select
        End Select

        Return returnval
    End Function

    ''' <summary>
    ''' The built-in rule never asks for a sync, so only the hook can make this return True.
    ''' </summary>
    Protected Overridable Function IsSyncRequiredForQuestion(PropertyName As String, TargetQuestion As Question) As Boolean
        'default to not implemented
        Dim bIsImplemented As Boolean = False
        Dim bActualValue As Boolean = False

        OnDeterminingSyncingRequiredForQuestion(PropertyName, TargetQuestion, bIsImplemented, bActualValue)
        If bIsImplemented Then
            Return bActualValue
        End If

        Return False
    End Function

    ''' <summary>
    ''' Compares this drawing against the item it is assigned to. AssignedType picks whether the
    ''' Window, Windowset or Mull value is read; an unlisted type yields False for that property.
    ''' </summary>
    Protected Overridable Function IsSyncRequiredForOther(PropertyName As String, TargetOther As Object) As Boolean
        'default to not implemented
        Dim bIsImplemented As Boolean = False
        Dim bActualValue As Boolean = False

        OnDeterminingSyncingRequiredForOther(PropertyName, TargetOther, bIsImplemented, bActualValue)
        If bIsImplemented Then
            Return bActualValue
        End If

        Select Case PropertyName
            Case "StartX"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Window
                        ' Example: StartX 10.0 against a window StartX of 10.0008 stays in sync;
                        ' 10.01 needs a sync.
                        If Math.Abs(StartX - AssignedWindow.StartX) > 0.001 Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Windowset
                        If Math.Abs(StartX - AssignedWindowset.StartX) > 0.001 Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Mull
                        If Math.Abs(StartX - AssignedMull.StartX) > 0.001 Then
                            Return True
                        End If
                End Select
            Case "StartY"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Window
                        If Math.Abs(StartY - AssignedWindow.StartY) > 0.001 Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Windowset
                        If Math.Abs(StartY - AssignedWindowset.StartY) > 0.001 Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Mull
                        If Math.Abs(StartY - AssignedMull.StartY) > 0.001 Then
                            Return True
                        End If
                End Select
            ' Width and Height are only compared for mulls; for windows and windowsets these names
            ' give False here.
            Case "Width"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Mull
                        If Math.Abs(Width - AssignedMull.Width) > 0.001 Then
                            Return True
                        End If
                End Select
            Case "Height"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Mull
                        If Math.Abs(Height - AssignedMull.Height) > 0.001 Then
                            Return True
                        End If
                End Select
            Case "Shape"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Window
                        ' Shapes are compared directly here, unlike the string comparison used for
                        ' dimensions; mulls are not checked.
                        If Shape <> AssignedWindow.Shape Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Windowset
                        If Shape <> AssignedWindowset.Shape Then
                            Return True
                        End If
                End Select
            Case "Facing"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Window
                        If Facing <> AssignedWindow.Facing Then
                            Return True
                        End If
                    Case ADPAssignedItemTypes.Windowset
                        If Facing <> AssignedWindowset.Facing Then
                            Return True
                        End If
                End Select
                ' Explicit return, with the same result as falling through to the end.
                Return False
            Case "SubUnitName"
                ' Reads AssignedWindow whatever AssignedType is, and compares it with the name in
                ' the sub-unit creation attributes; any difference reports a sync.
                If AssignedWindow.SubUnitName = SubUnitCreationAttributes.SubUnitName Then
                    Return False
                Else
                    Return True
                End If
            Case "Hold Width"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Mull
                        ' Hold Width applies only to a vertical mull whose parent is a grid
                        ' manager. Its column's sizing method then decides the result.
                        If AssignedMull.MullOrientation = MullOrientations.Vertical AndAlso ParentADP IsNot Nothing AndAlso ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            Dim manager As AADPGridManager
                            ' The ADPManagerType check above is what justifies treating the parent
                            ' as a grid manager.
                            manager = ParentADP
                            If manager IsNot Nothing Then
                                Dim pos = manager.GetADPPosition(Me)
                                ' An empty position means this drawing is not placed in the
                                ' grid, so no column is looked up. Any column that is not
                                ' Absolute (fixed) reports a sync; no width values are compared.
                                If pos <> ADPGridPosition.Empty AndAlso manager.ColumnDefinitions(pos.Column).SizingMethod <> ADPGridManagerColumnSizingMethods.Absolute Then
                                    Return True
                                End If
                            End If
                        End If
                End Select
            Case "Hold Height"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.Mull
                        ' Mirror of Hold Width: only a horizontal mull in a grid manager, decided
                        ' by its row's sizing method. An Empty position skips the row lookup and
                        ' gives False.
                        If AssignedMull.MullOrientation = MullOrientations.Horizontal AndAlso ParentADP IsNot Nothing AndAlso ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            Dim manager As AADPGridManager
                            manager = ParentADP
                            If manager IsNot Nothing Then
                                Dim pos = manager.GetADPPosition(Me)
                                ' Any row that is not Absolute (fixed) reports a sync.
                                If pos <> ADPGridPosition.Empty AndAlso manager.RowDefinitions(pos.Row).SizingMethod <> ADPGridManagerRowSizingMethods.Absolute Then
                                    Return True
                                End If
                            End If
                        End If
                End Select
        End Select

        ' Every path that finds no mismatch ends here.
        Return False
    End Function

    ''' <summary>
    ''' There are two signatures for each of the In Space GenerateComponent method.
    ''' One uses the shape that is set in the parent and one allows the user to pass in a shape
    ''' </summary>
    ''' <returns></returns>
    Public Function GenerateComponentsFromShape() As Boolean

        ' Returns whatever the overload returns for the shape currently set on this drawing.
        Return GenerateComponentsFromShape(Shape)
    End Function
End Class
