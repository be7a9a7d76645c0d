// The pieces name namespaces by older names too: the shared business types both as TormeVex.X and
// as CommonLibrary.X (RemoteDataAccessSQL.IsLIMOnATwoStepQuote.cs with this alias), the client model's WebCommon and
// DetermineI18NStatus as ParadigmPlus.X (WeltaRia.X), and TormeVex's NameValue and Quotation
// namespaces by their last names alone. One namespace under two names each.
global using CommonLibrary = TormeVex;
global using ParadigmPlus = WeltaRia;
global using NameValue = TormeVex.NameValue;
global using Quotation = TormeVex.Quotation;
// The older sinks of namespace WeltaRia read their settings as the newer CustomSinks do.
global using SinkCreationData = ZALDETIA.RemoteDataAccessSQL.CustomSinks.SinkCreationData;
global using BaseCustomSink = ZALDETIA.RemoteDataAccessSQL.CustomSinks.BaseCustomSink;
global using IDataAccess = ZALDETIA.IDataAccess;
// The stock unit hashing methods (Off, Shop, Full, ExactUnitConfiguration), by the name the pieces give them.
global using ZensaVik = TormeVex.StockUnits.StockUnitHashMethods;
global using EncryptionTripleDES = TormeVex.EncryptionTripleDES;
// The quote and deposit payment methods (PaymentInformation.PaymentMethod), by the name 70.cs gives them.
global using PaymentMethod = TormeVex.PaymentMethodEnum;
