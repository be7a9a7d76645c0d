// The release screen (ReleaseToWIPControl) names ReportingHelper without its namespace (ReportingShared), as FormStatusReport does.
global using ReportingHelper = ReportingShared.ReportingHelper;
