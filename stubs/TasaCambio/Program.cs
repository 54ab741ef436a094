// Stand-in for the exchange-rate SOAP service: mono tasacambio.exe <port> <rates file> (see ServidorTasaCambio.cs).
using System;
using System.Threading;

namespace Stubs
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            new ServidorTasaCambio(int.Parse(args[0]), args[1]).Iniciar();
            Console.WriteLine("Exchange-rate stand-in on http://127.0.0.1:" + args[0] + "/, rates from " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
