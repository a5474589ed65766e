// Example: plays the native host of the bradeTra bridge, as native code drives it through Module1.
// Usage: mono AvxHost.exe [port]
using System;
using System.Runtime.InteropServices;
using System.Text;
using bradeTra.Avx;

static class Program
{
    // The function pointers stay valid only while these delegates live.
    static readonly MyAvxCallback ServerFunction1 = (data, clientId) => Double(data, 1);
    static readonly MyAvxCallback ServerFunction2 = (data, clientId) => Double(data, 2);
    static readonly MyAvxCallback ClientFunction = (data, clientId) =>
    {
        BitConverter.GetBytes(clientId).CopyTo(data, 12);
        return 7;
    };

    // A server function: reads the number at offset 0 of the 552-byte buffer, writes its double
    // at offset 4 and its own number at offset 8.
    static int Double(byte[] data, int function)
    {
        int n = BitConverter.ToInt32(data, 0);
        BitConverter.GetBytes(2 * n).CopyTo(data, 4);
        BitConverter.GetBytes(function).CopyTo(data, 8);
        return 100 + function;
    }

    static unsafe int Main(string[] args)
    {
        int port = args.Length > 0 ? int.Parse(args[0]) : 8731;
        Module1.bradeTra_RunServerAsService(1);   // no message boxes

        IntPtr f1 = Marshal.GetFunctionPointerForDelegate(ServerFunction1);
        IntPtr f2 = Marshal.GetFunctionPointerForDelegate(ServerFunction2);
        bool ok = Module1.bradeTra_OpenServer("net.tcp://localhost:" + port, "AvxDemo", f1, f2, f2, f2, f2, f2);
        Console.WriteLine("OpenServer net.tcp://localhost:" + port + "/AvxDemo: " + ok);

        ok = Module1.bradeTra_OpenClient("net.tcp://localhost", port, "/AvxDemo/AvxDemo", -3000,
            Marshal.GetFunctionPointerForDelegate(ClientFunction));
        Console.WriteLine("OpenClient with test call: " + ok);
        int id = Module1.bradeTra_SetServerCallBack("demo-user", 2);
        Console.WriteLine("SetServerCallBack demo-user, slot 2: id " + id);

        solrevo_WcfCallbackStruct cmd = new solrevo_WcfCallbackStruct();
        byte* buffer = (byte*)&cmd;
        *(int*)buffer = 21;
        Console.WriteLine("CallServer slot 1: " + Module1.bradeTra_CallServer(&cmd, 1)
            + ", 21 doubled: " + *(int*)(buffer + 4) + ", by function " + *(int*)(buffer + 8));
        Console.WriteLine("CallServer slot 9: " + Module1.bradeTra_CallServer(&cmd, 9));

        int count = Module1.bradeTra_GetClient(&cmd, -1);
        Console.WriteLine("GetClient count: " + count);
        for (int i = 0; i < count; i++)
        {
            int r = Module1.bradeTra_GetClient(&cmd, i);
            Console.WriteLine("GetClient " + i + ": " + r + ", user " + Marshal.PtrToStringAnsi((IntPtr)(buffer + 40))
                + ", id " + *(int*)(buffer + 4) + ", slot " + *(int*)(buffer + 8));
        }
        Console.WriteLine("GetClient " + count + ": " + Module1.bradeTra_GetClient(&cmd, count));

        Console.WriteLine("CallClient " + id + ": " + Module1.bradeTra_CallClient(&cmd, id));
        Console.WriteLine("CallClient all (-99): " + Module1.bradeTra_CallClient(&cmd, -99));

        Module1.bradeTra_CloseClient(id);
        Console.WriteLine("CloseClient " + id + ": clients left " + Module1.bradeTra_GetClient(&cmd, -1));
        Module1.bradeTra_CloseServer();
        Console.WriteLine("CloseServer: done");
        return 0;
    }
}
