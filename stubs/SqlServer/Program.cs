// Stand-in for SQL Server: there is none here. It listens on TCP 1433 of this machine, speaks as
// much TDS as Mono's SqlClient uses (prelogin without encryption, login, stored procedure calls)
// and hands each call to PostgreSQL through Npgsql, logged in with the user, password and
// database that the SQL Server login names (see Session.cs).
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServer
{
    class Program
    {
        static void Main()
        {
            var listener = new TcpListener(IPAddress.Loopback, 1433);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433");
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
