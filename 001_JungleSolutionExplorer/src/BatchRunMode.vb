' Defines three run modes for a batch: Process, Shell and ShellNoWait.
Imports Jungle.JungleActions
Imports Jungle.BaseInterfaces
Imports Jungle.JungleCodeModel.BaseClasses

Public Enum BatchRunMode
    Process
    Shell
    ShellNoWait
End Enum
