' Declares the simulator selection control's code-behind class, which defines no members.
Namespace UserControl
Public Class install_SimSelection
End Class
End Namespace
