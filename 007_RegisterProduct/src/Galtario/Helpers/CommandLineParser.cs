using System;
using System.Collections.Generic;

namespace RegisterProduct.Galtario.Helpers
{
    /// <summary>
    /// Splits a command line into parameters (item 0 is the program) and options, which start with "/" or "-"
    /// (/allusers, /Language=fr).
    /// </summary>
    internal sealed class CommandLineParser
    {
        private readonly List<string> parameters = new List<string>();
        private readonly List<string> options = new List<string>();

        internal CommandLineParser(string[] args)
        {
            foreach (string arg in args)
            {
                if (parameters.Count > 0 && arg.Length > 1 && (arg[0] == '/' || arg[0] == '-'))
                    options.Add(arg.Substring(1));
                else
                    parameters.Add(arg);
            }
        }

        /// <summary>The parameter at index, or null past the end.</summary>
        internal string GetParameter(int index)
        {
            return index < parameters.Count ? parameters[index] : null;
        }

        internal bool HasOption(string name)
        {
            return options.Exists(o => string.Equals(o, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The text after prefix ("Language=") of the option that starts with it, or null.</summary>
        internal string GetOption(string prefix)
        {
            string option = options.Find(o => o.StartsWith(prefix, StringComparison.OrdinalIgnoreCase));
            return option?.Substring(prefix.Length);
        }
    }
}
