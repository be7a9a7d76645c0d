' What the 2021 JK pricing calls and no project holds, written from its callers.
Partial Public Class Pricing_JK_2021

    ''' <summary>The shared functions, which piece 16 calls through Me (Me.CSSharedFunctions.CustomValue, ...): their members are shared, so it holds no instance.</summary>
    Private ReadOnly CSSharedFunctions As CSSharedFunctions

End Class
