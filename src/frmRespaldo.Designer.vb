<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRespaldo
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
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblBaseDD = New System.Windows.Forms.Label
        Me.lblRuta = New System.Windows.Forms.Label
        Me.lblAviso = New System.Windows.Forms.Label
        Me.lblMonitor = New System.Windows.Forms.Label
        Me.btnMinimizar = New System.Windows.Forms.Button
        Me.SuspendLayout()
        ' 
        'Label2
        ' 
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(52, 95)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Base de datos:"
        ' 
        'Label1
        ' 
        Me.Label1.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(619, 22)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Respaldo de información"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' 
        'Label3
        ' 
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(52, 142)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Ruta del respaldo:"
        ' 
        'lblBaseDD
        ' 
        Me.lblBaseDD.BackColor = System.Drawing.Color.MediumAquamarine
        Me.lblBaseDD.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBaseDD.Location = New System.Drawing.Point(234, 94)
        Me.lblBaseDD.Name = "lblBaseDD"
        Me.lblBaseDD.Size = New System.Drawing.Size(144, 24)
        Me.lblBaseDD.TabIndex = 7
        ' 
        'lblRuta
        ' 
        Me.lblRuta.BackColor = System.Drawing.Color.MediumAquamarine
        Me.lblRuta.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRuta.Location = New System.Drawing.Point(234, 141)
        Me.lblRuta.Name = "lblRuta"
        Me.lblRuta.Size = New System.Drawing.Size(397, 48)
        Me.lblRuta.TabIndex = 8
        ' 
        'lblAviso
        ' 
        Me.lblAviso.BackColor = System.Drawing.Color.MediumAquamarine
        Me.lblAviso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAviso.Location = New System.Drawing.Point(16, 199)
        Me.lblAviso.Name = "lblAviso"
        Me.lblAviso.Size = New System.Drawing.Size(615, 24)
        Me.lblAviso.TabIndex = 9
        Me.lblAviso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' 
        'lblMonitor
        ' 
        Me.lblMonitor.BackColor = System.Drawing.Color.Black
        Me.lblMonitor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMonitor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonitor.ForeColor = System.Drawing.Color.MediumAquamarine
        Me.lblMonitor.Location = New System.Drawing.Point(16, 234)
        Me.lblMonitor.Name = "lblMonitor"
        Me.lblMonitor.Size = New System.Drawing.Size(615, 196)
        Me.lblMonitor.TabIndex = 10
        ' 
        'btnMinimizar
        ' 
        Me.btnMinimizar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMinimizar.Location = New System.Drawing.Point(607, 12)
        Me.btnMinimizar.Name = "btnMinimizar"
        Me.btnMinimizar.Size = New System.Drawing.Size(24, 24)
        Me.btnMinimizar.TabIndex = 12
        Me.btnMinimizar.Text = "_"
        Me.btnMinimizar.UseVisualStyleBackColor = True
        ' 
        'frmRespaldo
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSeaGreen
        Me.ClientSize = New System.Drawing.Size(643, 452)
        Me.Controls.Add(Me.btnMinimizar)
        Me.Controls.Add(Me.lblMonitor)
        Me.Controls.Add(Me.lblAviso)
        Me.Controls.Add(Me.lblRuta)
        Me.Controls.Add(Me.lblBaseDD)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmRespaldo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Respaldo de bases de datos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblBaseDD As System.Windows.Forms.Label
    Friend WithEvents lblRuta As System.Windows.Forms.Label
    Friend WithEvents lblAviso As System.Windows.Forms.Label
    Friend WithEvents lblMonitor As System.Windows.Forms.Label
    Friend WithEvents btnMinimizar As System.Windows.Forms.Button
End Class
