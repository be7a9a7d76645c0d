// 272's test harness views and purges the FENMERO object cache (140's internal FENMEROObjectCache).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PKTestHarness")]
