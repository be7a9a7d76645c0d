// 012's release screen names 065's ReportingHelper without its namespace (ReportingShared), as 082's status report does.
global using ReportingHelper = ReportingShared.ReportingHelper;
