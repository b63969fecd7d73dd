' Stand-in for the device's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel). A desktop has
' its own keyboard, so Enabled only remembers what the forms set; nothing is drawn.
Namespace Global.Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Inherits System.ComponentModel.Component

        Public Property Enabled As Boolean
    End Class
End Namespace
