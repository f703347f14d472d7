Partial Class MDIParent1
    Inherits System.Windows.Forms.Form

    Public WithEvents ToolStrip As System.Windows.Forms.ToolStrip

End Class
