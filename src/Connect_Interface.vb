' Declares the calls a host makes to handle selection changes, add and remove command-bar buttons,
' initialise, and update visibility.
Imports Microsoft.Office.Core

Interface Connect_Interface
    Sub HandleSelectionChange(ByVal ActiveExplorer As Object)
    Sub addButtons(ByVal standardBar As CommandBar)
    Sub init(ByVal application As Object)
    Sub closeMe(ByVal standardBar As CommandBar)
    Sub handleVisibility()
End Interface
