// ConfigurationSession (033) names the common library CommonLibrary (as 016 and 098 do) and reaches
// the performance data's types through their namespace's last name.
global using CommonLibrary = TormeVex;
global using PerformanceData = TormeVex.PerformanceData;
