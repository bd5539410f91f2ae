' Declares callbacks about a flag set: begin and end calls, and per-index notifications of true or
' false flags.
Namespace FlagSets

Public Interface IFlagSetGroupObserver
    Sub BeginStateUpdate(flagSet As IFlagSetReader)


    Sub NotifyFlagIsFalse(index As UInteger, flagSet As IFlagSetReader)
    Sub NotifyFlagIsTrue(index As UInteger)
    Sub EndStateUpdate(flagSet As IFlagSetReader)
End Interface
End Namespace
