using System.CommandLine;
using System.CommandLine.Invocation;

namespace CodexImageEditor.CommandLine;

public class CommandLineArgs {
    public string InputFilePath { get; set; } = string.Empty;
    public bool Beta { get; set; }
}
public static class CommandLineParser {
    public static CommandLineArgs Parse(string[] args) {
        // Definieren der Konsolenoptionen
        var filePathOption = new Option<string>("InputFilePath");
        // Options are named without dashes, so the command line must use these exact tokens.
        var betaOption = new Option<bool>("Beta");

        // Der Root-Command
        var rootCommand = new RootCommand("Bild-Editor") { filePathOption, betaOption };

        var commandLineArgs = new CommandLineArgs();

        // Handler setzen, der ausgeführt wird, wenn der Befehl ausgeführt wird
        rootCommand.SetHandler((inputFilePath, beta) => {
            commandLineArgs.InputFilePath = inputFilePath;
            commandLineArgs.Beta = beta;
        }, filePathOption, betaOption);

        // Die Konsolenargumente parsen und das Root-Command ausführen
        rootCommand.InvokeAsync(args);
        return commandLineArgs;
    }
}
