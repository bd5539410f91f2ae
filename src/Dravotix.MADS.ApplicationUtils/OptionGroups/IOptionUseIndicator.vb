' Declares a test of whether the item at an index uses an option.
Namespace OptionGroups

Public Interface IOptionUseIndicator

    Function ItemUsesOption(itemIndex As Integer, opt As IOption) As Boolean

End Interface
End Namespace
