' Clears primes across a window and all windows nested under it. It first copies each window's ID
' onto its oPC, then calls ClearPrimes, then recurses into its SubUnits.
Option Strict Off
Option Explicit On
Imports WeltaRia.VSAPKLibrary
Partial Public Class DrawingOverrideFunctions
       Inherits WeltaRia.VSAPKLibrary
	
       '**************************************************************
       '*                                                            *
       '*               CLEAR ALL PRIME COMPONENTS                   *
       '*                                                            *
       '**************************************************************
       '*                  Code Section = 4                          *
       '**************************************************************
       Sub ClearAllPrimes(ByVal SourceWindow As AWindow)
           '
           SourceWindow.oPC.ID = SourceWindow.ID
           ' The ID is set first so that oPC holds its own window's ID when ClearPrimes runs.
           SourceWindow.oPC.ClearPrimes()
           '
           Dim iUnit As AWindow
           ' A parent is cleared before its children, and an empty SubUnits ends that branch.
           For Each iUnit In SourceWindow.SubUnits
               '
               Call ClearAllPrimes(iUnit)
               '
           Next
           '
       End Sub
       
End Class
