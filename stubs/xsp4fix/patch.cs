// Points xsp4.exe's references to the removed Mono.Security TLS types at XspTlsShim.dll, and lets
// a GET request's body be read (xsp drops it; IIS passes it on, and some routes read it): the
// worker reads a body whatever the verb, and only when the request has a Content-Length.
using System;
using System.IO;
using System.Linq;
using Mono.Cecil;
using Mono.Cecil.Cil;

class Patch
{
    static void Main(string[] args)
    {
        var module = ModuleDefinition.ReadModule(args[0]);
        var shim = new AssemblyNameReference("XspTlsShim", new Version(1, 0, 0, 0));
        module.AssemblyReferences.Add(shim);
        var types = module.GetTypeReferences().Where(t => t.Namespace == "Mono.Security.Protocol.Tls").ToList();
        foreach (var type in types) type.Scope = shim;
        var leer = module.GetType("Mono.WebServer.XSPWorkerRequest").Methods.Single(m => m.Name == "ReadEntityBody");
        foreach (var ins in leer.Body.Instructions.Where(i => "GET".Equals(i.Operand))) ins.Operand = "HEAD";
        var il = leer.Body.GetILProcessor();
        var inicio = leer.Body.Instructions[0];
        var cabeceras = module.GetType("Mono.WebServer.XSPWorkerRequest").Fields.Single(f => f.Name == "headers");
        il.InsertBefore(inicio, il.Create(OpCodes.Ldarg_0));
        il.InsertBefore(inicio, il.Create(OpCodes.Ldfld, cabeceras));
        il.InsertBefore(inicio, il.Create(OpCodes.Ldstr, "Content-Length"));
        il.InsertBefore(inicio, il.Create(OpCodes.Callvirt, module.ImportReference(typeof(System.Collections.Hashtable).GetMethod("get_Item"))));
        il.InsertBefore(inicio, il.Create(OpCodes.Brtrue, inicio));
        il.InsertBefore(inicio, il.Create(OpCodes.Ldc_I4_0));
        il.InsertBefore(inicio, il.Create(OpCodes.Ret));
        module.Write(Path.Combine(args[1], Path.GetFileName(args[0])));
        Console.WriteLine("retargeted " + types.Count + " type refs");
    }
}
