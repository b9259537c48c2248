<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SingleLineWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LogLineLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LogLineLabel
        '
        Me.LogLineLabel.AutoSize = True
        Me.LogLineLabel.Location = New System.Drawing.Point(12, 9)
        Me.LogLineLabel.Name = "LogLineLabel"
        Me.LogLineLabel.Size = New System.Drawing.Size(52, 13)
        Me.LogLineLabel.TabIndex = 0
        Me.LogLineLabel.Text = "Starting..."
        '
        'SingleLineWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 31)
        Me.ControlBox = False
        Me.Controls.Add(Me.LogLineLabel)
        Me.Name = "SingleLineWindow"
        Me.Text = "Delegator Startup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LogLineLabel As Label
End Class
