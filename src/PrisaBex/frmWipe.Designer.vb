Namespace PrisaBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWipe
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.lblFree = New System.Windows.Forms.Label()
        Me.btnWipe = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblFree
        '
        Me.lblFree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFree.Location = New System.Drawing.Point(12, 12)
        Me.lblFree.Name = "lblFree"
        Me.lblFree.Size = New System.Drawing.Size(436, 62)
        Me.lblFree.TabIndex = 0
        Me.lblFree.Text = "Counting the free clusters..."
        '
        'btnWipe
        '
        Me.btnWipe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWipe.Enabled = False
        Me.btnWipe.Location = New System.Drawing.Point(298, 82)
        Me.btnWipe.Name = "btnWipe"
        Me.btnWipe.Size = New System.Drawing.Size(150, 23)
        Me.btnWipe.TabIndex = 1
        Me.btnWipe.Text = "Wipe free clusters"
        Me.btnWipe.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 100
        '
        'frmWipe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 117)
        Me.Controls.Add(Me.lblFree)
        Me.Controls.Add(Me.btnWipe)
        Me.Name = "frmWipe"
        Me.Text = "frmWipe"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblFree As System.Windows.Forms.Label
    Friend WithEvents btnWipe As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
End Namespace
