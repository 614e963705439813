Partial Class TipLabel
    Inherits System.Windows.Forms.Label

End Class
