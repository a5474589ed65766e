/*
 * Declares a WCF duplex contract: clients call the command interface over a required session, and
 * the service calls clients back through the callback interface. The stdcall delegate lets native
 * code and managed code call each other through function pointers with a byte buffer and client
 * id.
 */
using System.Runtime.InteropServices;
using System.ServiceModel;

namespace bradeTra.Avx
{

    //Declare the service contract which shared with client code
    [ServiceContract(SessionMode = SessionMode.Required, CallbackContract = typeof(ICallbacks))]
    public interface IAvxCommand
    {
        /// <summary>
        /// Values is passed by ref, so changes the service makes to the buffer are returned to the
        /// caller.
        /// </summary>
        [OperationContract(IsOneWay = false)]
        int ServerAction(ref byte[] Values, int serverFuncId);

        [OperationContract]
        int InitServerCallbacks(string user, int serverSlot);

        [OperationContract]
        int ExitServerCallbacks(int clientId);

        [OperationContract]
        int ServerTestCall();
    }

    public interface ICallbacks // for callback functions
    {
        [OperationContract(IsOneWay = false)]
        int MyCallbackFunction(ref byte[] Values, int clientId);
    };

    [ComVisible(true), UnmanagedFunctionPointer(CallingConvention.StdCall)]
    public delegate int MyAvxCallback(byte[] data, int clientId);
}
