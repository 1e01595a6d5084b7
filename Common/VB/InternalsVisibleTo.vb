' The Lizenzierung loader (031, Common.VB.Classes.Lizenzierung) is Friend: each program compiled its own copy.
' Built once here, it is opened to the programs that call it (one line a program).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GoBD")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Setup")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Velvelor")>
