/*
 * Six lookup column kinds; NotSet is 2, so a default value reads GrilleApp.
 */
namespace WeltaRiaEditor
{
    public enum DrawingParameterLookupColumnTypes
    {
        GrilleApp,
        GrillePattern,
        NotSet,
        Output,
        SimpleRuleQuestion,
        Template
    }
}
