// 178's AlveVioRenderDXF imports ZALDETIA.Configuration, which no part declares and from which it
// takes nothing: the namespace stands empty.
namespace ZALDETIA.Configuration
{
}
