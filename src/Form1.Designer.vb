<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl_Status = New System.Windows.Forms.Label()
        Me.Rtb_Log = New System.Windows.Forms.RichTextBox()
        Me.Rtb_LogEx = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'Lbl_Status
        '
        Me.Lbl_Status.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Lbl_Status.Location = New System.Drawing.Point(0, 436)
        Me.Lbl_Status.Name = "Lbl_Status"
        Me.Lbl_Status.Size = New System.Drawing.Size(784, 25)
        Me.Lbl_Status.TabIndex = 2
        Me.Lbl_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Rtb_Log
        '
        Me.Rtb_Log.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Rtb_Log.Location = New System.Drawing.Point(0, 0)
        Me.Rtb_Log.Name = "Rtb_Log"
        Me.Rtb_Log.ReadOnly = True
        Me.Rtb_Log.Size = New System.Drawing.Size(784, 276)
        Me.Rtb_Log.TabIndex = 0
        Me.Rtb_Log.Text = ""
        '
        'Rtb_LogEx
        '
        Me.Rtb_LogEx.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Rtb_LogEx.Location = New System.Drawing.Point(0, 276)
        Me.Rtb_LogEx.Name = "Rtb_LogEx"
        Me.Rtb_LogEx.ReadOnly = True
        Me.Rtb_LogEx.Size = New System.Drawing.Size(784, 160)
        Me.Rtb_LogEx.TabIndex = 1
        Me.Rtb_LogEx.Text = ""
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.Rtb_Log)
        Me.Controls.Add(Me.Rtb_LogEx)
        Me.Controls.Add(Me.Lbl_Status)
        Me.Name = "Form1"
        Me.Text = "Update"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Lbl_Status As System.Windows.Forms.Label
    Friend WithEvents Rtb_Log As System.Windows.Forms.RichTextBox
    Friend WithEvents Rtb_LogEx As System.Windows.Forms.RichTextBox
End Class
