using System.Runtime.CompilerServices;

// The terminal-services startup is internal to the app object; its tests call it directly.
[assembly: InternalsVisibleTo("ZALDETIA.ApplicationObject.Tests")]
