// The host's part, done over the SDK stand-in: loads a scene XML and a catalogue into the host
// session, then calls what the host would call for the command given.
//   KdHost <scene.xml> <catalogue|-> <key|-> <command> [arguments]
//   commands: export <file.xml>            writes the scene as the host exports it
//             docpdfm [design image] [cm]  exports the scene and opens the documents window with
//                                          the host's Appli (the scene's unit: mm, or cm)
//             encastre|diagonal|viga <id>  the plug-in's measuring dialog on that block
//             claves | traducir            the plug-in's catalogue-keys and translation dialogs
//             especiales <id> | especiales-escena
//                                          special articles on that object (or on the whole scene),
//                                          with the catalogue of the object's catalogue name in the
//                                          Catalogs folder beside KdHost
// A command that changes the scene saves it back to the scene file (the host's save). The host's
// language: the optional setting KDHOST_IDIOMA (ESP, ENG, FRA...; ESP when not set).
using System;
using System.IO;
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
        appli.SetLanguage(Environment.GetEnvironmentVariable("KDHOST_IDIOMA") ?? "ESP");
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
            case "docpdfm":
                string escena = Path.Combine(Path.GetTempPath(), "kdhost-escena.xml");
                appli.Scene.Unit = args.Length > 5 ? args[5] : "mm";
                appli.Scene.FileExportXML(escena, true);
                docpdfm.GlobalesVariables.GIniFile = docpdfm.GlobalesVariables.ExecutablePath + "docpdfm.ini";
                docpdfm.GlobalesVariables.GxmlFromScene = escena;
                docpdfm.GlobalesVariables.GImagenFromScene = args.Length > 4 ? args[4] : "";
                System.Windows.Forms.Application.Run(new docpdfm.frmMain(appli));
                return 0;
        }
        if (args.Length > 4 && int.TryParse(args[4], out int activo))
            appli.Scene.SetActiveObject(activo);
        var plugin = new BriroNia.Plugin(appli);
        switch (args[3])
        {
            case "encastre":
                return Resultado(plugin.MedidasEncastre(0), appli, args[0]);
            case "diagonal":
                return Resultado(plugin.MedidasDiagonal(0), appli, args[0]);
            case "viga":
                return Resultado(plugin.MedidasViga(0), appli, args[0]);
            case "especiales":
                plugin.ColocarEspeciales(0);
                appli.Scene.FileExportXML(args[0], true);
                Console.WriteLine("Script del objeto {0}: {1}", appli.Scene.GetActiveObject(), appli.Scene.ObjectGetScript(appli.Scene.GetActiveObject()));
                return 0;
            case "especiales-escena":
                plugin.ColocarEspecialesEscena(0);
                appli.Scene.FileExportXML(args[0], true);
                Console.WriteLine("Escena con especiales: " + args[0]);
                return 0;
            case "claves":
                plugin.Claves(0);
                return 0;
            case "traducir":
                plugin.Traducir(0);
                return 0;
        }
        Console.WriteLine("Comando desconocido: " + args[3]);
        return 1;
    }

    static int Resultado(bool guardado, Appli appli, string escena)
    {
        int id = appli.Scene.GetActiveObject();
        if (guardado)
            appli.Scene.FileExportXML(escena, true);
        Console.WriteLine(guardado ? "Descripción del bloque {0}:\n{1}" : "Sin cambios en el bloque {0}", id,
            appli.Scene.ObjectGetInfo(id, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10));
        return 0;
    }
}
