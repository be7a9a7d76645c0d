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
        OnBoth
    }
}
