''' <summary>
''' Shape wrapper used with extendable implementations that hold segmented parametrics
''' </summary>
''' <remarks>
''' This object is exactly like the ASegmentedMullADP but is used as a quick way to put a shape into an extendable way.
''' </remarks>
Public Class GenericMullSegmentADP
    Inherits AMullSegmentADP

End Class
