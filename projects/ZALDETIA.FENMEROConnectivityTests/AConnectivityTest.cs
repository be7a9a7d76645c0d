namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Base class for all Connectivity Tests. This class provides a common interface and common properties for all tests.
    /// </summary>
    public abstract class AConnectivityTest : IConnectivityTest
    {
        #region Public Instance Events
        /// <summary>
        /// Event to notify the GUI that we have started testing the connectivity of a component.
        /// </summary>
        public event OnUpdateStatus UpdateStatus;
        #endregion

        #region Public Instance Properties
        /// <summary>
        /// Title of test to perform. This is displayed in the test criteria list, and also appears in the final results.
        /// </summary>
        public abstract string Title
        {
            get;
        }

        /// <summary>
        /// This is the numeric code that corresponds to the error seen through the test. It can be dispayed after the test has been run.
        /// </summary>
        public virtual int ErrorCode
        {
            get;
            set;
        }

        /// <summary>
        /// Message describing the results of the test. This can be displayed after the test has been completed.
        /// </summary>
        public virtual string ResultMessage
        {
            get;
            set;
        }

        /// <summary>
        /// This property lists the setting that were used in the performance of the test.
        /// </summary>
        public virtual string TestPerformed
        {
            get;
            set;
        }
        #endregion

        #region Public Instance Methods
        /// <summary>
        /// This method runs the actual test of the connectivity of the component.
        /// </summary>
        public abstract bool RunTest();
        #endregion

        #region Public Instance Accessors
        /// <summary>
        /// This method returns the status of the test. True if the test was successful, false if the test failed.
        /// </summary>
        public bool Success { get; set; }
        #endregion

        #region Public Instance Methods (IConnectivityTest interface)
        /// <summary>
        /// Run the test
        /// </summary>
        public void Run()
        {
            // The event is null when nothing has subscribed, so it is raised only if a handler
            // exists.
            if (UpdateStatus != null)
            {
                UpdateStatus(true);
            }
            // true signals the start and false the end of the test. If RunTest throws, the
            // exception propagates before the false notification and leaves Success at its
            // previous value.
            Success = RunTest();
            if (UpdateStatus != null)
            {
                UpdateStatus(false);
            }
        }
        #endregion
    }
}
