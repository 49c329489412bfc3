// Stand-in for the outside command-line argument parser that 004 and 005 use (no registry serves it). It fills the
// public fields marked [Argument] from /name:value or -name:value (string fields) and /name, /name+ or /name-
// (bool fields); the name is the field's name or its ShortName, in any case. @file reads one argument per line of
// the file. /?, /help or any error prints the usage to Console.Out and returns false.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace CommandLine
{
    public enum ArgumentType { Required, AtMostOnce }

    [AttributeUsage(AttributeTargets.Field)]
    public sealed class ArgumentAttribute : Attribute
    {
        public ArgumentAttribute(ArgumentType type) { Type = type; }
        public ArgumentType Type { get; }
        public string ShortName { get; set; }
        public string HelpText { get; set; }
    }

    public static class Parser
    {
        public static bool ParseArgumentsWithUsage(string[] args, object destination)
        {
            var fields = destination.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance)
                .Where(f => f.IsDefined(typeof(ArgumentAttribute), false)).ToList();
            string error = Parse(args, destination, fields);
            if (error == null)
                return true;
            if (error.Length > 0)
                Console.Out.WriteLine("Error: " + error);
            Console.Out.WriteLine("Usage: " + Path.GetFileName(Environment.GetCommandLineArgs()[0]) + " [arguments]");
            foreach (FieldInfo field in fields)
            {
                ArgumentAttribute a = Attr(field);
                string form = "/" + field.Name + (field.FieldType == typeof(bool) ? "[+|-]" : ":<string>");
                Console.Out.WriteLine("    {0,-30} {1}{2} (short form /{3})", form, a.HelpText,
                    a.Type == ArgumentType.Required ? " (required)" : "", a.ShortName ?? field.Name);
            }
            return false;
        }

        static ArgumentAttribute Attr(FieldInfo field) =>
            (ArgumentAttribute)Attribute.GetCustomAttribute(field, typeof(ArgumentAttribute));

        // Returns null when every argument was taken, "" for a help request, else the error.
        static string Parse(IEnumerable<string> args, object destination, List<FieldInfo> fields)
        {
            var seen = new HashSet<FieldInfo>();
            var expanded = new List<string>();
            foreach (string arg in args)
            {
                if (!arg.StartsWith("@"))
                    expanded.Add(arg);
                else
                {
                    try { expanded.AddRange(File.ReadAllLines(arg.Substring(1)).Select(l => l.Trim()).Where(l => l.Length > 0)); }
                    catch (Exception ex) { return "Cannot read response file '" + arg.Substring(1) + "': " + ex.Message; }
                }
            }
            foreach (string arg in expanded)
            {
                if (arg.Length < 2 || (arg[0] != '/' && arg[0] != '-'))
                    return "Unrecognized argument '" + arg + "'";
                int colon = arg.IndexOf(':');
                string name = colon < 0 ? arg.Substring(1) : arg.Substring(1, colon - 1);
                if (name == "?" || name.Equals("help", StringComparison.OrdinalIgnoreCase))
                    return "";
                string value = colon < 0 ? null : arg.Substring(colon + 1);
                FieldInfo field = Find(fields, name);
                bool? flag = null;
                if (field == null && colon < 0 && (name.EndsWith("+") || name.EndsWith("-")))
                {
                    flag = name.EndsWith("+");
                    field = Find(fields, name.Substring(0, name.Length - 1));
                }
                if (field == null)
                    return "Unrecognized argument '" + arg + "'";
                if (!seen.Add(field))
                    return "Duplicate '" + name + "' argument";
                // Only bool and string fields are served here: any other field type is handed the
                // raw string through SetValue, which throws, whereas the library's parser converts
                // int, uint, enum and array arguments.
                if (field.FieldType == typeof(bool))
                {
                    if (value != null)
                        return "Argument '" + name + "' takes no value, only + or -";
                    field.SetValue(destination, flag ?? true);
                }
                else if (value == null || flag != null)
                    return "Missing value for argument '" + name + "'";
                else
                    field.SetValue(destination, value);
            }
            FieldInfo missing = fields.FirstOrDefault(f => Attr(f).Type == ArgumentType.Required && !seen.Contains(f));
            return missing == null ? null : "Missing required argument '/" + missing.Name + "'";
        }

        static FieldInfo Find(List<FieldInfo> fields, string name) =>
            fields.FirstOrDefault(f => f.Name.Equals(name, StringComparison.OrdinalIgnoreCase)
                                       || name.Equals(Attr(f).ShortName, StringComparison.OrdinalIgnoreCase));
    }
}
