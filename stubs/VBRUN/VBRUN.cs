// Stand-in for the VBRUN type library: FormShowConstants, see README.md.
namespace VBRUN
{
    public enum FormShowConstants
    {
        vbModeless = 0,
        vbModal = 1
    }
}
