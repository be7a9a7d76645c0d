// The namespace BrataTec's MainForm imports (as the invoice creator BaseInvoiceCreator does); no project declares a type in it.
namespace TormeVex.User
{
}
