// Stand-in for the OLE automation type library's IPictureDisp (stdole), which is Windows COM
// interop and not to be had here. The add-in only passes pictures through this type; it calls
// none of its members.
namespace stdole
{
    public interface IPictureDisp
    {
    }
}
