// The namespace 166's MainForm imports (as 011's invoice creator does); no part declares a type in it.
namespace TormeVex.User
{
}
