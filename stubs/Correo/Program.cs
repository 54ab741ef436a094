// Stand-in for the mail server: mono correo.exe <port> <folder> (see ServidorCorreo.cs).
using System;
using System.Threading;

namespace Stubs
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            ServidorCorreo servidor = new ServidorCorreo(int.Parse(args[0]), args[1]);
            servidor.Iniciar();
            Console.WriteLine("SMTP stand-in on 127.0.0.1:" + servidor.Puerto + ", messages in " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
