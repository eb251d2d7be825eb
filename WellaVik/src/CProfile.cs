namespace WellaVik
{
    /// <summary>
    /// Timing profile that Module1 creates (Module1.Prof); nothing in this part records into it.
    /// </summary>
    public class CProfile
    {
    }
}
