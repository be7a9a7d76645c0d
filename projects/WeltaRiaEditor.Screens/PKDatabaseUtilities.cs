using WeltaRiaEditor;
using System.Text;
