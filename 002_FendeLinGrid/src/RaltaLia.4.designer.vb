Partial Public Class RaltaLia
    Inherits System.Windows.Forms.UserControl

End Class
