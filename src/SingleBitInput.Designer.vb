<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SingleBitInput
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SingleBitInput))
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "CheckedBlue.png")
        Me.ImageList.Images.SetKeyName(1, "CheckedRed.png")
        Me.ImageList.Images.SetKeyName(2, "Unchecked.png")
        Me.ImageList.Images.SetKeyName(3, "DisabledChecked.png")
        Me.ImageList.Images.SetKeyName(4, "DisabledUnchecked.png")
        Me.ImageList.Images.SetKeyName(5, "MouseOverChecked.png")
        Me.ImageList.Images.SetKeyName(6, "MouseOverUnchecked.png")
        Me.ImageList.Images.SetKeyName(7, "MouseOverChecked - Red.png")
        Me.ImageList.Images.SetKeyName(8, "MouseOverUnchecked - Red.png")
        '
        'SingleBitInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MinimumSize = New System.Drawing.Size(12, 12)
        Me.Name = "SingleBitInput"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ImageList As System.Windows.Forms.ImageList

End Class
