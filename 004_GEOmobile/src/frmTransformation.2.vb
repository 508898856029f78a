Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form
End Class
