' The Lizenzierung loader (031, Common.VB.Classes.Lizenzierung) and OSVersionHelper (086) are Friend: each program
' compiled its own copy. Built once here, they are opened to the programs that call them (one line a program).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GoBD")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinArchivDMSUpdate")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Setup")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Velvelor")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Geräteverwaltung")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinBarcode")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinTelefoniePlus")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PhotoAppSynchro")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ChefInfoSystem")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IxtaRex")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinBZP")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinPlaner")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PelbeRel")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("RenneTia")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinArchivDMS")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinArchiv")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WinGALLENEX")>
