// The scheduler's first-commit files name the shared library's namespaces under the
// library's other name, CommonLibrary (CommonLibrary.Scheduling.Machine,
// CommonLibrary.XmlSettingHelper); in this build that library is TormeVex.
global using CommonLibrary = TormeVex;
