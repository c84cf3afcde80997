' The form's own label, button and check box types, placed by the designer.
Public Class LabelEx
    Inherits Label
End Class

Public Class ButtonEx
    Inherits Button
End Class

Public Class CheckBoxEx
    Inherits CheckBox
End Class
