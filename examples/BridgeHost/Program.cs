/*
 * Does the Node.js host's part for the bridge, the way edge-js does it: loads print.dll, makes a
 * print.Print and calls the public method named on the command line with the argument given after
 * it (always one argument, null when none is given), awaits the Task<object> and prints the reply.
 * An argument that is a JSON array is passed as object[] with its elements as JS values arrive
 * (strings as string, integers as int, other numbers as double, booleans as bool, arrays as
 * object[]); any other argument is passed as a string.
 * Several calls may follow one another on the command line; with no method named, calls are read
 * from standard input, one "Method [argument]" per line. The verb FormOpcionesImpresion opens the
 * print options dialog over a form that implements IOpcionesImpresion.
 *
 *   mono BridgeHost.exe PrintStr "hello"
 *   mono BridgeHost.exe PrintSerialStr '["hello","/dev/pts/3",9600,"None","One",8]'
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length > 0 && args[0] == "FormOpcionesImpresion")
        {
            return OptionsHost.Run();
        }
        Assembly bridge = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print.dll"));
        Type type = bridge.GetType("print.Print", true);
        object handler = Activator.CreateInstance(type);
        Func<string, bool> isMethod = name => type.GetMethod(name) != null;

        if (args.Length == 0)
        {
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                if (line.Trim().Length == 0) continue;
                string[] parts = line.Trim().Split(new[] { ' ' }, 2);
                Call(handler, type.GetMethod(parts[0]), parts.Length > 1 ? parts[1] : null);
            }
            return 0;
        }
        for (int i = 0; i < args.Length; )
        {
            MethodInfo method = type.GetMethod(args[i++]);
            string argument = i < args.Length && !isMethod(args[i]) ? args[i++] : null;
            Call(handler, method, argument);
        }
        return 0;
    }

    static void Call(object handler, MethodInfo method, string argument)
    {
        if (method == null)
        {
            Console.WriteLine("no such method");
            return;
        }
        object reply = ((Task<object>)method.Invoke(handler, new object[] { argument == null ? null : ToHostValue(argument) })).GetAwaiter().GetResult();
        Console.WriteLine(reply as string ?? JsonConvert.SerializeObject(reply));
    }

    static object ToHostValue(string argument)
    {
        return argument.TrimStart().StartsWith("[") ? ToJsValue(JToken.Parse(argument)) : argument;
    }

    static object ToJsValue(JToken token)
    {
        switch (token.Type)
        {
            case JTokenType.Array: return token.Select(ToJsValue).ToArray();
            case JTokenType.Integer: return (long)token >= int.MinValue && (long)token <= int.MaxValue ? (object)(int)token : (double)token;
            case JTokenType.Float: return (double)token;
            case JTokenType.Boolean: return (bool)token;
            case JTokenType.Null: return null;
            default: return token.ToString();
        }
    }
}

/// <summary>The calling form that FormOpcionesImpresion hands both checkbox states to.</summary>
class OptionsHost : Form, Print.IOpcionesImpresion
{
    public bool SetOpcionesImpresion(bool _precio_anterior, bool _precio_anterior_is_precio_actual)
    {
        Console.WriteLine("precio_anterior=" + _precio_anterior + " precio_anterior_is_precio_actual=" + _precio_anterior_is_precio_actual);
        return true;
    }

    public static int Run()
    {
        using (OptionsHost host = new OptionsHost())
        using (Print.FormOpcionesImpresion dialog = new Print.FormOpcionesImpresion(host))
        {
            Console.WriteLine(dialog.ShowDialog());
        }
        return 0;
    }
}
