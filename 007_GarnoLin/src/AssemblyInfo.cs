using System;
using System.Reflection;
using System.Runtime.CompilerServices;
//
// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
//
[assembly: AssemblyTitle("Universal Scheduling Calendar Control")]
[assembly: AssemblyDescription("Universal Scheduling Calendar Control")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("PelmeTia.Net, LLC")]
[assembly: AssemblyProduct("Universal Scheduling Calendar Control")]
[assembly: AssemblyCopyright("Copyright © PelmeTia.Net, LLC 2003")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]

//
// Version information for an assembly consists of the following four values:
//
//	  Major Version
//	  Minor Version 
//	  Build Number
//	  Revision
// 

//NOTE:  Version has to match setup project version*.*.*.*
[assembly: AssemblyVersion("1.0.3.0")]
