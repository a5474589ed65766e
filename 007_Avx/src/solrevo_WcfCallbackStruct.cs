using System.Runtime.InteropServices;

namespace bradeTra.Avx
{
// opaque 552 byte block shared with the native side
[StructLayout(LayoutKind.Sequential, Size = 552)]
public struct solrevo_WcfCallbackStruct
{
    private long m_data;
}
}
