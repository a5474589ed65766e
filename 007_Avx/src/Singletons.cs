/*
 * Holds one eagerly created, process-wide instance each of a Server and a Client wrapper. Their s1
 * and c1 fields start null.
 */
using System.ServiceModel;


public class Server                           //  Singleton Pattern
{
    public bradeTra.Avx.Server s1;
    private static Server _instance = new Server();
    public static Server Instance { get { return _instance; } }
}

public class Client                           //  Singleton Pattern
{
    public bradeTra.Avx.Client c1;
    private static Client _instance = new Client();
    public static Client Instance { get { return _instance; } }
}
