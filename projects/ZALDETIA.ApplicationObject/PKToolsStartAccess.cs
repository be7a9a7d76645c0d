using System.Runtime.CompilerServices;

// The PK tools' shared start (WeltaRia.PKToolsStart's PKToolsStartupHelper) runs the
// terminal-services startup and the Autoloader check.
[assembly: InternalsVisibleTo("WeltaRia.PKToolsStart")]
