/*
 * Builds a command-line string through chained calls on one shared StringBuilder, with each method
 * returning the same instance. Command, switch and property appends end with a space, so
 * GetCommand output carries a trailing space; Append and AppendLine add raw text with no space.
 */
using System.Text;

namespace SiMon_Common.Services;

public class CommandBuilder
{
    public StringBuilder Builder { get; } = new StringBuilder();

    public string GetCommand() => Builder.ToString();

    public CommandBuilder AppendCommand(string command)
    {
        Builder.Append(command).Append(' ');
        return this;
    }


    public CommandBuilder AppendSwitch(string @switch)
    {
        Builder.Append(@switch).Append(' ');
        return this;
    }

    public CommandBuilder AppendProperty(string flag, string value)
    {
        Builder.Append(flag).Append(' ');
        // Only a space triggers quoting: ("-o", "my file") yields -o "my file" and ("-o", "out")
        // yields -o out.
        var quote = value.Contains(' ');
        if (quote)
            Builder.Append('"');
        Builder.Append(value);
        if (quote)
            Builder.Append('"');
        Builder.Append(' ');
        return this;
    }

    public CommandBuilder Append<T>(T value)
    {
        Builder.Append(value);
        return this;
    }

    public CommandBuilder AppendLine(string value)
    {
        Builder.AppendLine(value);
        return this;
    }
}
