namespace WeltaRia
{
    public partial class TipToTipTypesWrapperList
    {
        /// <summary>The name the list gives that tip-to-tip type, else the type's own name.</summary>
        public string GetName(TipToTipTypes TipToTipType)
        {
            TipToTipTypesWrapper wrapper = Find(w => w.TipToTipType == TipToTipType);
            return wrapper != null ? wrapper.Name : TipToTipType.ToString();
        }
    }
}
