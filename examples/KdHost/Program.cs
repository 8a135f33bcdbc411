// The host's part, done over the SDK stand-in: loads a scene XML and a catalogue into the host
// session, then calls what the host would call for the command given.
//   KdHost <scene.xml> <catalogue|-> <key|-> <command> [arguments]
//   commands: export <file.xml>   writes the scene as the host exports it
using System;
using KD.SDK;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 4)
        {
            Console.WriteLine("KdHost <scene.xml> <catalogue|-> <key|-> <command> [arguments]");
            return 1;
        }
        var appli = new Appli();
        appli.Scene.FileImportXML(args[0]);
        if (args[1] != "-" && !appli.Catalog.FileLoad(args[1], args[2] == "-" ? "" : args[2]))
        {
            Console.WriteLine("Catálogo no cargado: " + args[1]);
            return 2;
        }
        switch (args[3])
        {
            case "export":
                appli.Scene.FileExportXML(args[4], true);
                Console.WriteLine("Escena exportada: " + args[4]);
                return 0;
        }
        Console.WriteLine("Comando desconocido: " + args[3]);
        return 1;
    }
}
