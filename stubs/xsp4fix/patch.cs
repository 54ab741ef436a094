// Points xsp4.exe's references to the removed Mono.Security TLS types at XspTlsShim.dll.
using System;
using System.IO;
using System.Linq;
using Mono.Cecil;

class Patch
{
    static void Main(string[] args)
    {
        var module = ModuleDefinition.ReadModule(args[0]);
        var shim = new AssemblyNameReference("XspTlsShim", new Version(1, 0, 0, 0));
        module.AssemblyReferences.Add(shim);
        var types = module.GetTypeReferences().Where(t => t.Namespace == "Mono.Security.Protocol.Tls").ToList();
        foreach (var type in types) type.Scope = shim;
        module.Write(Path.Combine(args[1], Path.GetFileName(args[0])));
        Console.WriteLine("retargeted " + types.Count + " type refs");
    }
}
