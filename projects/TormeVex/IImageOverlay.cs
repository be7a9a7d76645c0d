/*
 * Describes an image file with a start and end time, plus a validity check.
 */
using System;

namespace TormeVex
{
    public interface IImageOverlay
    {
        string ImageFileName { get; }
        DateTime StartDateTime { get; }
        DateTime EndDateTime { get; }

        bool IsValid();
    }
}
