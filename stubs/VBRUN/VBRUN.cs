// Stand-in for the VBRUN type library: FormShowConstants, see README.md.
namespace VBRUN
{
    public enum FormShowConstants
    {
        vbModal = 1
    }
}
