namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// The result of PrimeHelper.DoTheyIntersect: no crossing, a crossing at the first out point,
    /// at the second, or at both.
    /// </summary>
    public enum IntersectPoint
    {
        None,
        OnOne,
        OnTwo,
        OnBoth,
        Neither = None,
        First = OnOne,
        IntersectPoint1 = OnOne,
        Point1 = OnOne,
        Second = OnTwo,
        IntersectPoint2 = OnTwo,
        Point2 = OnTwo,
        Both = OnBoth,
        Point1AndPoint2 = OnBoth
    }
}
