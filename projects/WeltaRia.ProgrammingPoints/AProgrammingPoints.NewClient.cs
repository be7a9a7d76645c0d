namespace WeltaRia.ProgrammingPoints
{
    public abstract partial class AProgrammingPoints
    {
        /// <summary>Raised by ZALDETIA.AdministrativeUI's client form once its fields are set up (written from its caller); by default it does nothing.</summary>
        public virtual void AfterInitializeClientInfo(AfterInitializeClientInfoParameters parameters)
        {
        }
    }
}
