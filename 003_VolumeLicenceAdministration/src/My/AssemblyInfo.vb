Imports System.Reflection
Imports System.Runtime.CompilerServices

' The project's AssemblyInfo was not shipped: the version is the one the title, the status bar and
' the licence files' version check read (My.Application.Info.Version).
<Assembly: AssemblyTitle("Volume Licence Administration")>
<Assembly: AssemblyProduct("Volume Licence Administration")>
<Assembly: AssemblyVersion("1.0.0.0")>

' The tests drive the forms' controls (Friend).
<Assembly: InternalsVisibleTo("Tests")>
