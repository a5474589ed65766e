using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using bradeTra.Avx;
using Xunit;

/// <summary>The bradeTra bridge driven through Module1, as the native host calls it.</summary>
public unsafe class BridgeTests : IDisposable
{
    static int port = 8800;
    readonly List<bradeTra.Avx.Client> opened = new List<bradeTra.Avx.Client>();

    // Native server functions: the first writes the number at offset 0 plus one to offset 4.
    static readonly MyAvxCallback First = (data, clientId) =>
    {
        BitConverter.GetBytes(BitConverter.ToInt32(data, 0) + 1).CopyTo(data, 4);
        return 11;
    };
    static readonly MyAvxCallback Second = (data, clientId) => 22;
    static readonly MyAvxCallback ClientFunction = (data, clientId) => 33;

    static IntPtr Pointer(MyAvxCallback f) => Marshal.GetFunctionPointerForDelegate(f);

    public BridgeTests()
    {
        Module1.bradeTra_RunServerAsService(1);
    }

    // As the native host ends: its clients first, then the server.
    public void Dispose()
    {
        foreach (var client in opened)
            client.CloseClient(-1);
        Module1.bradeTra_CloseServer();
        Server.Instance.s1 = null;
        Client.Instance.c1 = null;
    }

    static bool OpenServer()
    {
        port++;
        IntPtr p2 = Pointer(Second);
        return Module1.bradeTra_OpenServer("net.tcp://localhost:" + port, "Avx", Pointer(First), p2, p2, p2, p2, p2);
    }

    bool OpenClient(int timeOut)
    {
        bool ok = Module1.bradeTra_OpenClient("net.tcp://localhost", port, "/Avx/Avx", timeOut, Pointer(ClientFunction));
        opened.Add(Client.Instance.c1);
        return ok;
    }

    [Fact]
    public void OpenClient_WithAndWithoutTestCall_RegistersWithUserAndSlot()
    {
        Assert.True(OpenServer());
        Assert.True(OpenClient(0));
        Assert.Equal(1, Module1.bradeTra_SetServerCallBack("anna", 3));
        Assert.True(OpenClient(-2000));
        Assert.Equal(2, Module1.bradeTra_SetServerCallBack("bert", 4));

        var cmd = new solrevo_WcfCallbackStruct();
        byte* b = (byte*)&cmd;
        Assert.Equal(2, Module1.bradeTra_GetClient(&cmd, -1));
        Assert.Equal(0, Module1.bradeTra_GetClient(&cmd, 1));
        Assert.Equal("bert", Marshal.PtrToStringAnsi((IntPtr)(b + 40)));
        Assert.Equal(2, *(int*)(b + 4));
        Assert.Equal(4, *(int*)(b + 8));
        Assert.Equal(-1001, Module1.bradeTra_GetClient(&cmd, 2));

        // a long user name is cut to the 511 bytes left in the block; what follows it stays
        Assert.True(OpenClient(0));
        Assert.Equal(3, Module1.bradeTra_SetServerCallBack(new string('c', 600), 5));
        byte* big = stackalloc byte[1200];
        Assert.Equal(0, Module1.bradeTra_GetClient((solrevo_WcfCallbackStruct*)big, 2));
        Assert.Equal(new string('c', 511), Marshal.PtrToStringAnsi((IntPtr)(big + 40)));
        Assert.Equal(0, big[600]);
    }

    [Fact]
    public void OpenClient_ToClosedPort_FailsTheProbe()
    {
        port++;
        Assert.False(OpenClient(500));
    }

    [Fact]
    public void CallServer_BySlot_PassesTheBufferBothWays()
    {
        Assert.True(OpenServer());
        Assert.True(OpenClient(0));
        var cmd = new solrevo_WcfCallbackStruct();
        byte* b = (byte*)&cmd;
        *(int*)b = 41;
        Assert.Equal(11, Module1.bradeTra_CallServer(&cmd, 0));
        Assert.Equal(42, *(int*)(b + 4));
        *(int*)b = 9;
        Assert.Equal(11, Module1.bradeTra_CallServer(&cmd, 1));
        Assert.Equal(10, *(int*)(b + 4));
        Assert.Equal(22, Module1.bradeTra_CallServer(&cmd, 6));
        Assert.Equal(-1000, Module1.bradeTra_CallServer(&cmd, 7));
        Assert.Equal(-1000, Module1.bradeTra_CallServer(&cmd, -1));
    }

    [Fact]
    public void CallClient_WithoutMatchingClient_Answers1000()
    {
        Assert.True(OpenServer());
        Assert.True(OpenClient(0));
        Assert.Equal(1, Module1.bradeTra_SetServerCallBack("anna", 0));
        var cmd = new solrevo_WcfCallbackStruct();
        Assert.Equal(-1000, Module1.bradeTra_CallClient(&cmd, 5));
    }

    [Fact]
    public void EntryPoints_WithoutServerOrClient_Answer1000_AndABadUriOpensNoServer()
    {
        var cmd = new solrevo_WcfCallbackStruct();
        Assert.Equal(-1000, Module1.bradeTra_SetServerCallBack("anna", 0));
        Assert.Equal(-1000, Module1.bradeTra_CallServer(&cmd, 0));
        Assert.Equal(-1000, Module1.bradeTra_CallClient(&cmd, -99));
        Assert.Equal(-1000, Module1.bradeTra_GetClient(&cmd, -1));
        Assert.False(Module1.bradeTra_OpenServer("kein uri", "Avx", IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero));
    }

    [Fact]
    public void CloseClient_LeavesTheList_AndCloseServerClosesThePort()
    {
        Assert.True(OpenServer());
        Assert.True(OpenClient(0));
        Assert.Equal(1, Module1.bradeTra_SetServerCallBack("anna", 0));
        Assert.True(OpenClient(0));
        Assert.Equal(2, Module1.bradeTra_SetServerCallBack("bert", 0));
        var cmd = new solrevo_WcfCallbackStruct();
        Module1.bradeTra_CloseClient(2);
        Assert.Equal(1, Module1.bradeTra_GetClient(&cmd, -1));
        Assert.Equal(0, Module1.bradeTra_GetClient(&cmd, 0));
        Assert.Equal(1, *(int*)((byte*)&cmd + 4));
        opened[0].CloseClient(1);
        Assert.Equal(0, Module1.bradeTra_GetClient(&cmd, -1));

        Module1.bradeTra_CloseServer();
        Assert.False(OpenClient(500));   // the port is closed
    }

    [Fact]
    public void RunProg_StartsAProgram_AndAnswersFalseForAMissingOne()
    {
        Assert.True(Module1.solrevo_RunProg("/bin/sleep", "2", 0));
        Assert.False(Module1.solrevo_RunProg("/kein/programm", "", 0));
    }
}
