' Extends ICommand with a method for raising command-state changes on demand.
Imports System.Windows.Input

Public Interface ICommandAncestor
    Inherits ICommand

    Overloads Sub OnCanExecuteChanged()

End Interface
