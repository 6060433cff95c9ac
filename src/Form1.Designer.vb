<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.lblArquivo = New System.Windows.Forms.Label()
        Me.btnGerar = New System.Windows.Forms.Button()
        Me.clbAbas = New System.Windows.Forms.CheckedListBox()
        Me.SuspendLayout()
        '
        'btnAbrir
        '
        Me.btnAbrir.Location = New System.Drawing.Point(558, 208)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(198, 34)
        Me.btnAbrir.TabIndex = 1
        Me.btnAbrir.Text = "Abrir Excel"
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'lblArquivo
        '
        Me.lblArquivo.AutoSize = True
        Me.lblArquivo.Location = New System.Drawing.Point(31, 19)
        Me.lblArquivo.Name = "lblArquivo"
        Me.lblArquivo.Size = New System.Drawing.Size(0, 16)
        Me.lblArquivo.TabIndex = 2
        '
        'btnGerar
        '
        Me.btnGerar.Location = New System.Drawing.Point(558, 267)
        Me.btnGerar.Name = "btnGerar"
        Me.btnGerar.Size = New System.Drawing.Size(198, 35)
        Me.btnGerar.TabIndex = 3
        Me.btnGerar.Text = "Gerar DXF"
        Me.btnGerar.UseVisualStyleBackColor = True
        '
        'clbAbas
        '
        Me.clbAbas.FormattingEnabled = True
        Me.clbAbas.Location = New System.Drawing.Point(12, 77)
        Me.clbAbas.Name = "clbAbas"
        Me.clbAbas.Size = New System.Drawing.Size(485, 276)
        Me.clbAbas.TabIndex = 4
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.clbAbas)
        Me.Controls.Add(Me.btnGerar)
        Me.Controls.Add(Me.lblArquivo)
        Me.Controls.Add(Me.btnAbrir)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnAbrir As Button
    Friend WithEvents lblArquivo As Label
    Friend WithEvents btnGerar As Button
    Friend WithEvents clbAbas As CheckedListBox
End Class
