// Namespaces the files import and use nothing of.
namespace MedicsAppDataProv
{
}

namespace Quatezo.DataProvider
{
}
