' Holds one shared IntraSellContext, built from GetConnString when the module first initializes.
Imports IntraSell_EF

Module ModuleIntraSellEF
    Public IntraSellContext As New IntraSellContext(GetConnString())
End Module
