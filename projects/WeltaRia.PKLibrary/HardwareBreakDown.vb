''' <summary>
''' Every field is text, including the yes-or-no ones such as KeyedLock and Egress, so no value is
''' typed or checked here. An unset field is Nothing.
''' </summary>
Public Structure HardwareBreakDown
    Dim Type As String '- overall window type (slider, awning, casement etc)
    Dim Handle As String '- type of handle used on sash
    Dim Lockset As String '- type of lock used in the handle
    Dim KeyedLock As String '- if the lock is keyed (INT windows only)
    Dim KeyedAlike As String '- if locks are keyed alike (INT windows only)
    Dim Color As String '- color of handles and hardware
    Dim SecondaryLock As String '- if a secondary lock is used
    Dim DoubleLock As String '- if a double lock is used
    Dim Egress As String '- if egress hardware is used (INT windows only)
    Dim CoastGuard As String '- if Caost Guard hardware is used (INT windows only)
    Dim BalanceCovers As String '- if balanced cover are used (Int windows only)
    Dim CrankCovers As String '- if crank covers are used (Int windows only)
    Dim SashLifts As String '- if sash lifts are used (Int windows only)
    Dim SashFinish As String '- the finish of the sash (Int windows only)
    Dim HingeType As String '- the type of hinges used (Int windows only)
    Dim HingeFinish As String '- the finish of the hinges (Int windows only)
    Dim Description As String '- Description of hardware by manufacturer or sets
    Dim Prep As String '- Hardware Prep
    Dim DummyHandle As String '- Dummy Handle used on CT windows
End Structure
