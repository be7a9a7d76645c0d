// A namespace AlveVioCustomParadigmConfig.cs imports that no built project declares: nothing of it is used.
namespace ZALDETIA.LogUtility { }
