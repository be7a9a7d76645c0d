' Supplies the per-item decisions and display strings that a bill-of-materials base class asks
' for, in three parallel families chosen by the source object passed in: a window, a common object
' alone, or a mull together with a common object. Each family has filters for assemblies, assembly
' instructions, assembly parts, part instructions and routing codes, and each of those returns
' True for every ID it is given. The Get functions of all three families hand their arguments
' unchanged to the base class, so the returned text is exactly what the base produces. No state is
' kept between calls, so the results do not depend on the order in which the base calls these
' members.
Imports System.Text ' to use the StringBuilder

''' <summary>
''' Overrides every shown hook of PKLibrary.NonCS_BillOfMaterials. Each override belongs to one
''' family by its parameter types, so editing one body affects only calls made with that source
''' type.
''' </summary>
Public Class GeneratedScript_BillOfMaterials
    Inherits PKLibrary.NonCS_BillOfMaterials

    ''' <summary>
    ''' Neither the window nor AssemblyID is read, so any ID, including zero or a negative value,
    ''' gets True. A condition on AssemblyID here would be the only way this family's assembly
    ''' answer could differ from True.
    ''' </summary>
    Public Overrides Function CSAssemblyFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Both IDs are ignored. The answer does not depend on what the assembly filter above returned
    ''' for the same AssemblyID; any link between them would have to be coded here.
    ''' </summary>
    Public Overrides Function CSAssemblyInstructionFiltering(ByVal SourceWindow As WeltaRia.AWindow, _
                                                             ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' PartID is not checked against AssemblyID, so a part ID paired with any assembly ID still
    ''' gets True.
    ''' </summary>
    Public Overrides Function CSAssemblyPartFiltering(ByVal SourceWindow As WeltaRia.AWindow, _
                                                      ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' All three IDs are accepted in any combination. This result is independent of the part filter
    ''' and the instruction filters, which are answered separately.
    ''' </summary>
    Public Overrides Function CSAssemblyPartInstructionFiltering(ByVal SourceWindow As WeltaRia.AWindow, _
                                                                 ByVal AssemblyID As Integer, _
                                                                 ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' RoutingCodeID is ignored, so every routing code of every assembly gets True.
    ''' </summary>
    Public Overrides Function CSAssemblyRoutingCodeFiltering(ByVal SourceWindow As WeltaRia.AWindow, _
                                                             ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Same set of filters as the window family, one for one, but keyed by an AVSACommon instead of
    ''' a window. The argument is not read, and the result is True.
    ''' </summary>
    Public Overrides Function CSWrappingAssemblyFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Mirrors the window instruction filter. Changing the window version does not change this one,
    ''' because the overload is chosen by argument type.
    ''' </summary>
    Public Overrides Function CSWrappingAssemblyInstructionFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSWrappingAssemblyPartFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSWrappingAssemblyPartInstructionFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                                         ByVal AssemblyID As Integer, _
                                                                         ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSWrappingAssemblyRoutingCodeFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                                     ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Takes both a Mull and an AVSACommon, reads neither, and returns True. These are separate
    ''' overloads from the common-only family, so both need editing if a rule must apply to both.
    ''' </summary>
    Public Overrides Function CSMullAssemblyFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSMullAssemblyInstructionFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                                 ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSMullAssemblyPartFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                          ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSMullAssemblyPartInstructionFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                                     ByVal AssemblyID As Integer, _
                                                                     ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
        Return True
    End Function

    Public Overrides Function CSMullAssemblyRoutingCodeFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                                 ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
        Return True
    End Function

    ' Note that for the "Get" Functions, the user may also modify the formatting of the returned string
    ' via any modifier that is applicable to a .NET string, like ToUpper, etc.
    Public Overrides Function GetInstructionValue(ByVal SourceWindow As WeltaRia.AWindow, _
                                                  ByVal AssemblyID As Integer, _
                                                  ByVal InstructionID As Integer) As String
        ' Passes the same window and IDs straight to the base. No checks are added, so a null
        ' window or an unknown ID reaches the base as given, and the result is whatever the base
        ' returns for them.
        Return MyBase.GetInstructionValue(SourceWindow, AssemblyID, InstructionID)
    End Function

    Public Overrides Function GetPartIDValue(ByVal SourceWindow As WeltaRia.AWindow, _
                                             ByVal AssemblyID As Integer, _
                                             ByVal PartID As Integer) As String
        ' Calls the base part-ID getter, which is a different base call from GetPartValue below.
        ' Keep the two distinct when changing either one.
        Return MyBase.GetPartIDValue(SourceWindow, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartValue(ByVal SourceWindow As WeltaRia.AWindow, _
                                           ByVal AssemblyID As Integer, _
                                           ByVal PartID As Integer) As String
        ' Returns the base text for the part unchanged. Any formatting applied here affects only
        ' calls that come in with a window.
        Return MyBase.GetPartValue(SourceWindow, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartWarehouseLocationValue(ByVal SourceWindow As WeltaRia.AWindow, _
                                                            ByVal AssemblyID As Integer, _
                                                            ByVal PartID As Integer) As String
        ' Delegates the warehouse location lookup to the base using the same assembly and part
        ' IDs.
        Return MyBase.GetPartWarehouseLocationValue(SourceWindow, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartInstructionValue(ByVal SourceWindow As WeltaRia.AWindow, _
                                                      ByVal AssemblyID As Integer, _
                                                      ByVal PartID As Integer, _
                                                      ByVal InstructionID As Integer) As String
        ' Forwards all three IDs in their original order, so swapping PartID and InstructionID
        ' here would quietly fetch a different value.
        Return MyBase.GetPartInstructionValue(SourceWindow, AssemblyID, PartID, InstructionID)
    End Function

    Public Overrides Function GetInstructionValue(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                  ByVal AssemblyID As Integer, _
                                                  ByVal InstructionID As Integer) As String
        ' The common-object overload is picked at compile time by argument type, so editing it
        ' leaves the window version above unchanged.
        Return MyBase.GetInstructionValue(SourceCommon, AssemblyID, InstructionID)
    End Function

    Public Overrides Function GetPartIDValue(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                             ByVal AssemblyID As Integer, _
                                             ByVal PartID As Integer) As String
        Return MyBase.GetPartIDValue(SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartValue(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                           ByVal AssemblyID As Integer, _
                                           ByVal PartID As Integer) As String
        ' Forwards to the base common-object part getter with its arguments untouched.
        Return MyBase.GetPartValue(SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartWarehouseLocationValue(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                            ByVal AssemblyID As Integer, _
                                                            ByVal PartID As Integer) As String
        Return MyBase.GetPartWarehouseLocationValue(SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartInstructionValue(ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                      ByVal AssemblyID As Integer, _
                                                      ByVal PartID As Integer, _
                                                      ByVal InstructionID As Integer) As String
        ' Keeps the AssemblyID, PartID, InstructionID order that the base signature expects.
        Return MyBase.GetPartInstructionValue(SourceCommon, AssemblyID, PartID, InstructionID)
    End Function

    Public Overrides Function GetInstructionValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                  ByVal AssemblyID As Integer, _
                                                  ByVal InstructionID As Integer) As String
        ' Passes both the Mull and the AVSACommon on, in the same order as this signature declares
        ' them.
        Return MyBase.GetInstructionValue(SourceMull, SourceCommon, AssemblyID, InstructionID)
    End Function

    Public Overrides Function GetPartIDValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                             ByVal AssemblyID As Integer, _
                                             ByVal PartID As Integer) As String
        Return MyBase.GetPartIDValue(SourceMull, SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                           ByVal AssemblyID As Integer, _
                                           ByVal PartID As Integer) As String
        ' The mull-family part text comes straight from the base. A change here does not reach the
        ' window or common-only families.
        Return MyBase.GetPartValue(SourceMull, SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartWarehouseLocationValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                            ByVal AssemblyID As Integer, _
                                                            ByVal PartID As Integer) As String
        Return MyBase.GetPartWarehouseLocationValue(SourceMull, SourceCommon, AssemblyID, PartID)
    End Function

    Public Overrides Function GetPartInstructionValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, _
                                                      ByVal AssemblyID As Integer, _
                                                      ByVal PartID As Integer, _
                                                      ByVal InstructionID As Integer) As String
        ' The last mull-family getter also delegates unchanged, so each of the fifteen Get
        ' overrides in this class returns exactly the base value.
        Return MyBase.GetPartInstructionValue(SourceMull, SourceCommon, AssemblyID, PartID, InstructionID)
    End Function

End Class
