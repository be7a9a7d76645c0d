namespace WeltaRia
{
    public enum QuestionTypes
    {
        Generic,
        Wall
    }
}
