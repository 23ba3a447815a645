' Contract for objects that build and return their own WPF element.
Imports System.Windows

Public Interface ICreatableFrameworkElement
    Function CreateFrameworkElement() As FrameworkElement
End Interface
