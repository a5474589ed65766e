/*
 * Duplex contract. The service requires a session and calls back through ICallbacks. Clients send
 * byte blocks through ServerAction, register for callbacks with InitServerCallbacks, and the
 * service returns data through MyCallbackFunction.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Runtime.InteropServices;

namespace bradeTra.Avx
{
    [ServiceContract(SessionMode = SessionMode.Required, CallbackContract = typeof(ICallbacks))]
    public interface IAvxCommand
    {
        /// <summary>
        /// Two-way, so the caller blocks until the reply brings back the updated array.
        /// </summary>
        [OperationContract(IsOneWay = false)]
        Int32 ServerAction(ref byte[] Values, Int32 serverFuncId);


        [OperationContract(IsOneWay = false)]
        Int32 InitServerCallbacks(string user, Int32 serverSlot);

        [OperationContract]
        Int32 ExitServerCallbacks(Int32 clientId);

        [OperationContract]
        Int32 ServerTestCall();

    }

    public interface ICallbacks
    {
        [OperationContract(IsOneWay = false)]
        Int32 MyCallbackFunction(ref byte[] Values, Int32 clientId);
       
    }

    [ComVisible(true)]
    [UnmanagedFunctionPointer(CallingConvention.StdCall)]
    public delegate Int32 MyAvxCallback(Byte[] data, Int32 clientId);

}
