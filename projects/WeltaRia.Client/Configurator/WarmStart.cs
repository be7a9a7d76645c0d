using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using TormeVex;
using TormeVex.Brands;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace WeltaRia.WarmStart
{
    /// <summary>What a warm start was handed: the preload configuration text and the session's brands.</summary>
    public class WarmStartConfiguration
    {
        public WarmStartConfiguration(string serialized, BrandList brands)
        {
            Serialized = serialized ?? string.Empty;
            Brands = brands;
        }

        public string Serialized { get; }
        public BrandList Brands { get; }
    }

    /// <summary>The warm start's log: its lines go to the trace, by level and category.</summary>
    public interface IWarmStartLogger : IDisposable
    {
        void Warning(string message, string category);
        void Information(string message, string category);
        void Error(string message, string category);
        int Warnings { get; }
        int Errors { get; }
    }

    /// <summary>Tells whether the warm start was cancelled (the first time it is seen, the log says so).</summary>
    public class WarmStartCancelWrapper
    {
        private readonly CancellationToken? token;
        private readonly IWarmStartLogger logger;
        private bool logged;

        public WarmStartCancelWrapper(CancellationToken? token, IWarmStartLogger logger)
        {
            this.token = token;
            this.logger = logger;
        }

        public bool IsCancellationRequested
        {
            get
            {
                bool cancelled = token.HasValue && token.Value.IsCancellationRequested;
                if (cancelled && !logged)
                {
                    logged = true;
                    logger.Warning("Warm start cancelled.", "Cancel");
                }
                return cancelled;
            }
        }
    }

    /// <summary>Times the block it wraps; when disposed, hands the milliseconds to its callback.</summary>
    public class WarmStartTimer : IDisposable
    {
        private readonly Stopwatch watch = Stopwatch.StartNew();
        private readonly Action<long> onDone;

        public WarmStartTimer(IWarmStartLogger logger, TraceLevel level, Action<long> onDone)
        {
            Start = DateTime.Now;
            this.onDone = onDone;
        }

        public DateTime Start { get; }

        public void Dispose()
        {
            watch.Stop();
            onDone?.Invoke(watch.ElapsedMilliseconds);
        }
    }

    /// <summary>What a warm start run counted.</summary>
    public class WarmStartResult
    {
        public int Warnings { get; set; }
        public int Errors { get; set; }
        public int BrandsLoaded { get; set; }
    }

    /// <summary>
    /// Warms the session's brands before the first line: each brand's data access builds its window group
    /// standard object, which loads the brand's PK library through the class factory. A brand that fails is
    /// logged as an error and the others go on; a cancel stops before the next brand.
    /// </summary>
    public class WarmStartProcessing
    {
        private readonly IWarmStartLogger logger;
        private readonly MultiBrandDataAccess dataAccess;
        private readonly WarmStartCancelWrapper cancel;

        public WarmStartProcessing(WarmStartConfiguration configuration, Guid? machineID, IWarmStartLogger logger, MultiBrandDataAccess dataAccess,
            ConfiguratorVersionInfo version, clsApplicationConfiguration appConfig, WarmStartCancelWrapper cancel)
        {
            this.logger = logger;
            this.dataAccess = dataAccess;
            this.cancel = cancel;
        }

        public WarmStartResult Run(string pkPath, PKDLLInfoByVersionList pkDLLs)
        {
            WarmStartResult result = new WarmStartResult();
            if (dataAccess != null)
            {
                foreach (KeyValuePair<int, IAppDataAccess> brand in dataAccess.All)
                {
                    if (cancel.IsCancellationRequested)
                        break;
                    try
                    {
                        brand.Value.GetWindowGroupStandardObject();
                        result.BrandsLoaded++;
                        logger.Information(String.Format("Brand {0} loaded", brand.Key), "Brand");
                    }
                    catch (Exception ex)
                    {
                        logger.Error(String.Format("Brand {0}: {1}", brand.Key, ex.Message), "Brand");
                    }
                }
            }
            result.Warnings = logger.Warnings;
            result.Errors = logger.Errors;
            return result;
        }
    }

    /// <summary>
    /// Makes a new window group holding one window set, laid out and filled, as the configurator's product
    /// selection does (none when the brand has no such window set).
    /// </summary>
    public static class WarmStartPKWindowset
    {
        public static AWindowGroup NewWindowGroupFromWSID(ConfiguratorAppObject appObject, int WSID, IAppDataAccess dataAccess, bool screensRequired, ConfiguratorTypes? parentConfiguratorType)
        {
            AWindowset windowset = (AWindowset)dataAccess.GetWindowSet(WSID, false);
            if (windowset == null)
                return null;
            AWindowGroup group = (AWindowGroup)dataAccess.GetWindowGroupStandardObject();
            group.ScreensRequired = screensRequired;
            group.WindowSets.Add(windowset);
            windowset.ApplyLayoutChangesWrap();
            windowset.FillWindowsWrap();
            group.CalcMullWindowGroups(false);
            return group;
        }
    }
}

namespace WeltaRia.WarmStart.Logging
{
    /// <summary>Makes the warm start's logger.</summary>
    public static class WarmStartCreateLogger
    {
        public static IWarmStartLogger Create(WarmStartConfiguration configuration)
        {
            return new TraceLogger();
        }

        private class TraceLogger : IWarmStartLogger
        {
            public int Warnings { get; private set; }
            public int Errors { get; private set; }

            public void Warning(string message, string category) { Warnings++; Trace.TraceWarning("WarmStart {0}: {1}", category, message); }
            public void Information(string message, string category) { Trace.TraceInformation("WarmStart {0}: {1}", category, message); }
            public void Error(string message, string category) { Errors++; Trace.TraceError("WarmStart {0}: {1}", category, message); }
            public void Dispose() { Trace.Flush(); }
        }
    }
}
