// AlveVioRenderDXF imports ZALDETIA.Configuration, which no built project declares and from which it
// takes nothing: the namespace stands empty.
namespace ZALDETIA.Configuration
{
}
