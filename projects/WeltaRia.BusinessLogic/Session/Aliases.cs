// ConfigurationSession (WeltaRia.BusinessLogic) names the common library CommonLibrary (as ZALDETIA.CallOldParadigm and ZALDETIA.StockUnitManagement do) and reaches
// the performance data's types through their namespace's last name.
global using CommonLibrary = TormeVex;
global using PerformanceData = TormeVex.PerformanceData;
