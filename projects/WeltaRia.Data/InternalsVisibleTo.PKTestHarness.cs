// WeltaRia.PKTestHarness views and purges the FENMERO object cache (the internal FENMEROObjectCache).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PKTestHarness")]
