using System;
using System.Reflection;
using System.Runtime.InteropServices;

[assembly: AssemblyTitle("UTF8_CONV")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyCompany("")]
[assembly: AssemblyProduct("UTF8_CONV")]
[assembly: AssemblyCopyright("Copyright © Sample Signage Ltd 2008")]
[assembly: AssemblyTrademark("")]
[assembly: ComVisible(false)]
[assembly: Guid("d03037b7-0756-46ba-880e-ae9c961f0635")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
