Imports System.Windows.Media.Media3D
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports WeltaRia.PKLibrary.EDMLClasses.D3

Partial Public Class TestVert
  Inherits AEDMLElement

  Public Sub New()
    MyBase.New(True) 'call to super is mandatory as the first statement
    ' Assigned after MyBase.New so they override base defaults: the outline is not auto-calculated
    ' and is always closed.
    AutoCalculateShape = False
    CloseShape = True
  End Sub

#Region "Definitions"

#End Region 'Definitions

#Region "Methods"

#End Region 'Methods

End Class
