// The scheduler's first-commit files call the shared library's MyUtilities by its plain
// name (MyUtilities.GetDefaultPrinter()); in this build that class is TormeVex.MyUtilities.
global using MyUtilities = TormeVex.MyUtilities;
