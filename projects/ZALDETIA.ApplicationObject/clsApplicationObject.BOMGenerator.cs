using System;

namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject : IDisposable
    {
        /// <summary>Lets go of the data accesses the app object holds (the PK tools dispose it when they end: ZALDETIA.BOMGenerator.GUI's start).</summary>
        public void Dispose()
        {
            (LocalDataAccess as IDisposable)?.Dispose();
            (RemoteDataAccessSQL as IDisposable)?.Dispose();
        }
    }
}
