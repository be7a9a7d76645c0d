namespace WeltaRiaEditor.DoorModels
{

    /// <summary>
    /// FixedValue is 0, so an unset calculation defaults to a fixed value.
    /// </summary>
    public enum DoorModelAnswerCalculations
    {
        FixedValue = 0,
        OffsetFromSize
    }

    /// <summary>
    /// Used in the DoorModels &amp; DoorModelSegments tables to dictate which dimension is must be used
    /// </summary>
    public enum DoorModelDimensions
    {
        /// <summary>
        /// I don't think should be used.  For some reason, 0 is default, 0 is NotSet in our other enums so thought 
        /// I'd add it in here in case it should be something
        /// </summary>
        NotSet = 0,
        /// <summary>
        /// Implicit numbering makes these 1 to 4; inserting a member shifts every later value.
        /// </summary>
        FrameWidth,
        FrameHeight,
        SlabWidth,
        SlabHeight
    }

}
