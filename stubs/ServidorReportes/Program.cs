// Stand-in for the report server: mono servidorreportes.exe <port> <reports site folder> (see ServidorReportes.cs).
using System;
using System.Threading;

namespace Stubs
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            new ServidorReportes(int.Parse(args[0]), args[1]).Iniciar();
            Console.WriteLine("Report server stand-in on http://127.0.0.1:" + args[0] + "/, files under " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
