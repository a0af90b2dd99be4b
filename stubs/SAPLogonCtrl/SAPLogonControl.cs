// Stand-in part: interop types of the logon control that the first commit uses and does not hold: the control's class
// interface (NewConnection) and the connection's class interface.
namespace SAPLogonCtrl
{
    public interface SAPLogonControl
    {
        object NewConnection();
    }

    public interface Connection : _CSAPLogonConnection
    {
    }
}
