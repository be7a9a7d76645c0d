namespace WeltaRia
{
    /// <summary>
    /// The hooks a PK library overrides to give a mull's value or extra question alternate
    /// attribute values and additional attributes: the model keeps the value it is given and adds none.
    /// </summary>
    public abstract partial class AVSALibrary
    {
        public virtual string GetMullValueAttributeValue(string CurrentValue, Mull SourceMull)
        {
            return CurrentValue;
        }

        public virtual AdditionalAttribute[] GetMullValueAdditionalAttributes(Mull SourceMull)
        {
            return new AdditionalAttribute[0];
        }

        public virtual string GetMullQuestionAttributeValue(string CurrentValue, Mull SourceMull, ExtensibleMullQuestion SourceQuestion)
        {
            return CurrentValue;
        }

        public virtual AdditionalAttribute[] GetMullQuestionAdditionalAttributes(Mull SourceMull, ExtensibleMullQuestion SourceQuestion)
        {
            return new AdditionalAttribute[0];
        }

        public virtual string GetMullCommonValueAttributeValue(string CurrentValue, MullList SourceMulls)
        {
            return CurrentValue;
        }

        public virtual AdditionalAttribute[] GetMullCommonValueAdditionalAttributes(MullList SourceMulls)
        {
            return new AdditionalAttribute[0];
        }

        public virtual string GetMullCommonQuestionAttributeValue(string CurrentValue, MullList SourceMulls, ExtensibleMullQuestion SourceQuestion)
        {
            return CurrentValue;
        }

        public virtual AdditionalAttribute[] GetMullCommonQuestionAdditionalAttributes(MullList SourceMulls, ExtensibleMullQuestion SourceQuestion)
        {
            return new AdditionalAttribute[0];
        }
    }
}
