// The library's example: loads the setup block from the JSON file named by the first argument,
// checks the stored license and, when there is none, shows the nag screen with its Enter License
// button, which opens the registration form.
using System;
using System.IO;
using JalteVex;
using JalteVex.EasyIntegration;

internal static class Program
{
    [STAThread]
    private static void Main(string[] args)
    {
        TLLInitChunk chunk = JsonHelper.JsonDeserialize<TLLInitChunk>(File.ReadAllText(args[0]));
        TLLInterface licensing = new TLLInterface(chunk);
        Console.WriteLine("Hardware ID: " + licensing.GetActualHardwareID());
        Console.WriteLine("Last verification result: " + licensing.LastVerificationResult);
        if (!licensing.IsLicenseValid())
        {
            licensing.NagScreenConfig.ShowEnterLicenseButton = true;
            licensing.ShowNagScreen();
        }
    }
}
