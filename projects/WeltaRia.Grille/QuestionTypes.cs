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
        YesNo,
        FLOAT,
        TEXT,
        LIST,
        LOOKUP,
        SelectionQuestion,
        ImageQuestion,
        NumberQuestion,
        PickListQuestion
    }
}
