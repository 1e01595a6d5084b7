using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
[assembly: AssemblyTitle("Google Map Control with WPF")]
[assembly: AssemblyDescription("Google Map Control with Browser UI (IE)")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyProduct("author@mail.example")]
[assembly: AssemblyCopyright("Copyright ©   2013 by author@mail.example")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]

// Setting ComVisible to false makes the types in this assembly not visible 
// to COM components.  If you need to access a type in this assembly from 
// COM, set the ComVisible attribute to true on that type.
[assembly: ComVisible(false)]

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//
[assembly: AssemblyVersion("11.0.12.0")]
[assembly: AssemblyFileVersion("11.0.12.0")]
