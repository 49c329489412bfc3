// The custom-control library GatewayListControl imports; nothing of it is used.
namespace Quatezo.MedicsElite.CustomControls
{
}
