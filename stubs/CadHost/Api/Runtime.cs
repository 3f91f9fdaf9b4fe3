// Stand-in for the CAD system's .NET API (Autodesk.AutoCAD.Runtime): attributes the host reads to load an
// add-in, the lisp data type codes, and the API's exception type. Only the members the add-in uses.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [Flags]
    public enum CommandFlags { Session = 0x200000 }

    /// <summary>Marks a static or instance method as a command of the host.</summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    /// <summary>Marks a method taking a ResultBuffer as a lisp function of the host.</summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class LispFunctionAttribute : Attribute
    {
        public LispFunctionAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    /// <summary>Start hooks of an add-in: Initialize after loading, Terminate when the host ends.</summary>
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    /// <summary>Names the add-in's start class (a class implementing IExtensionApplication).</summary>
    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ExtensionApplicationAttribute : Attribute
    {
        public ExtensionApplicationAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }

    /// <summary>Type codes of lisp values in a ResultBuffer.</summary>
    public enum LispDataType : short
    {
        Double = 5001, Int16 = 5003, Text = 5005, Int32 = 5010,
        ListBegin = 5016, ListEnd = 5017, Nil = 5019, T_atom = 5021
    }

    public enum ErrorStatus { InvalidInput = 1, KeyNotFound, FileNotFound, NoDocument, InvalidPlotInfo }

    /// <summary>The API's exception; thrown by the stand-in for invalid names, missing keys and files.</summary>
    public class Exception : System.Exception
    {
        public Exception(ErrorStatus status, string message) : base(message) { }
    }
}

namespace Autodesk.AutoCAD.Internal
{
    using System.Collections.Generic;

    /// <summary>
    /// Strings sent with Document.SendStringToExecute wait here, one command or lisp expression per
    /// item, until the host runs them after the current command. Without the host nothing runs them.
    /// </summary>
    public static class CommandQueue
    {
        static readonly Queue<string> items = new Queue<string>();
        public static int Count { get { lock (items) return items.Count; } }
        public static void Enqueue(string line) { lock (items) items.Enqueue(line); }
        public static string Dequeue() { lock (items) return items.Count > 0 ? items.Dequeue() : null; }
        public static void Clear() { lock (items) items.Clear(); }
    }
}
