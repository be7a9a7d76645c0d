using System.Reflection;

[assembly: AssemblyVersion("3049.0.0.0")]
