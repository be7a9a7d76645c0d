/*
 * Tests answer-based value types: the window call size dictionary and its comparer, drawing offset
 * lookup, and the copies that Clone makes. Size builds an Answer with a new ID, a display name and
 * a float value; lookups use the IDs and sorting uses the values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WeltaRia;
using Xunit;

public class AnswerGridTests
{
    private static Answer Size(string name, float value)
    {
        return new Answer { ID = Guid.NewGuid(), DisplayName = name, FloatValue = value };
    }

    [Fact]
    public void CallSizeGridListsEachWidthAndHeightOnceInSizeOrder()
    {
        // The width names end in " x ", so a pair's ToString reads "36 x 24".
        Answer w36 = Size("36 x ", 36), w24 = Size("24 x ", 24), h12 = Size("12", 12), h24 = Size("24", 24);
        WindowCallSizeAnswerDictionary grid = new WindowCallSizeAnswerDictionary();
        // The third argument marks the pair as egress, which ToString shows as the (Egress)
        // suffix.
        WindowCallSizeAnswer egress = new WindowCallSizeAnswer(w36, h24, true);
        // The keys 36x24, 36x12 and 24x12 repeat width 36 and height 12.
        grid.Add(egress, egress);
        grid.Add(new WindowCallSizeAnswer(w36, h12), null);
        grid.Add(new WindowCallSizeAnswer(w24, h12), null);

        // Each answer appears once, sorted by value: widths 24 then 36, heights 12 then 24.
        Assert.Equal(new[] { w24, w36 }, grid.GetUniqueCallWidthAnswers());
        Assert.Equal(new[] { h12, h24 }, grid.GetUniqueCallHeightAnswers());
        Assert.Equal("36 x 24(Egress)", egress.ToString());
        // A pair is found by its two answer IDs alone, egress or not.
        Assert.Same(egress, grid[new WindowCallSizeAnswer(w36, h24)]);
    }

    [Fact]
    public void CallSizesSortByAreaAfterMissingOnes()
    {
        // Areas: square 24 × 24 = 576, wide 36 × 12 = 432.
        WindowCallSizeAnswer square = new WindowCallSizeAnswer(Size("24", 24), Size("24", 24));
        WindowCallSizeAnswer wide = new WindowCallSizeAnswer(Size("36", 36), Size("12", 12));
        List<WindowCallSizeAnswer> sizes = new List<WindowCallSizeAnswer> { square, null, wide };

        sizes.Sort(new WindowCallSizeAnswerComparer());

        // The null entry sorts first, then the smaller area, so wide comes before square.
        Assert.Equal(new[] { null, wide, square }, sizes);
    }

    [Fact]
    public void DrawingOffsetsAreSelectedByAllFiveKeysOrByBackendName()
    {
        // casement and otherSeries differ only in SeriesID; frame shares series 5 with casement.
        DrawingOffset casement = new DrawingOffset(1, "SashGap") { SeriesID = 5 };
        DrawingOffset otherSeries = new DrawingOffset(1, "SashGap") { SeriesID = 6 };
        DrawingOffset frame = new DrawingOffset(2, "FrameGap") { SeriesID = 5 };
        DrawingOffsetList offsets = new DrawingOffsetList { casement, otherSeries, frame };

        // With the other keys at their unset values, only series 5 filters, leaving casement and
        // frame in list order.
        Assert.Equal(new[] { casement, frame }, offsets.SubSet(5, ProductTypes.NotSpecified, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.Standard));
        // FirstMatch finds the offset by backend name regardless of case.
        Assert.Same(frame, offsets.FirstMatch("FRAMEGAP"));
    }

    [Fact]
    public void ClonesShareNoAnswerOrSlab()
    {
        UpdateLayoutQuestion layout = new UpdateLayoutQuestion(new Question { BackendName = "Glass" }, Size("Clear", 1));
        // The copy's answer and question are separate objects, so changing them leaves the
        // original's values.
        UpdateLayoutQuestion layoutCopy = (UpdateLayoutQuestion)layout.Clone();
        layoutCopy.Answer.FloatValue = 2;
        layoutCopy.Question.BackendName = "Grille";
        Assert.Equal(1, layout.Answer.FloatValue);
        Assert.Equal("Glass", layout.Question.BackendName);

        EntryDoorSlabDefinition slab = new EntryDoorSlabDefinition { ID = 3, Name = "Half lite", CallWidth = Size("36", 36) };
        slab.GlassQuestionsAnswers.Add(new GenericQuestionToAnswer(Guid.NewGuid(), Guid.NewGuid()));
        EntryDoorSlabGlassOffsetCase offsetCase = new EntryDoorSlabGlassOffsetCase(slab, Size("Clear", 1));
        // The case clone copies the glass answer, the slab definition, its call width answer and
        // its glass question list; it keeps the slab name and the glass answer's ID.
        EntryDoorSlabGlassOffsetCase caseCopy = offsetCase.Clone();
        caseCopy.GlassAnswer.DisplayName = "Frosted";
        caseCopy.SlabDefinition.CallWidth.FloatValue = 32;
        caseCopy.SlabDefinition.GlassQuestionsAnswers.Clear();

        Assert.Equal("Clear", offsetCase.GlassAnswer.DisplayName);
        Assert.Equal(36, slab.CallWidth.FloatValue);
        Assert.Single(slab.GlassQuestionsAnswers);
        Assert.Equal("Half lite", caseCopy.SlabDefinition.Name);
        Assert.Equal(offsetCase.GlassAnswer.ID, caseCopy.GlassAnswer.ID);
    }
}
