namespace WeltaRia
{
    public enum QuestionTypes
    {
        PickList,
        MultiPickList,
        Numeric,
        TextBox,
        Generic,
        Wall,
        Alphanumeric,
        SingleList,
        MultiList,
        YesNo
    }
}
