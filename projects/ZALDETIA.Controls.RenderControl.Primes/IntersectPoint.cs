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
        // The grille patterns' names for the same results.
        Neither = None,
        First = OnOne,
        Second = OnTwo,
        Both = OnBoth,
        IntersectPoint1 = OnOne,
        IntersectPoint2 = OnTwo,
        Point1 = OnOne,
        Point2 = OnTwo,
        Point1AndPoint2 = OnBoth,
    }
}
