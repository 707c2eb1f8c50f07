<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Detail_Vorschau
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Grafik_Temp = New System.Windows.Forms.PictureBox
        CType(Me.Grafik_Temp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grafik_Temp
        '
        Me.Grafik_Temp.BackColor = System.Drawing.Color.White
        Me.Grafik_Temp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Grafik_Temp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grafik_Temp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grafik_Temp.Location = New System.Drawing.Point(0, 0)
        Me.Grafik_Temp.Name = "Grafik_Temp"
        Me.Grafik_Temp.Size = New System.Drawing.Size(330, 330)
        Me.Grafik_Temp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Grafik_Temp.TabIndex = 5
        Me.Grafik_Temp.TabStop = False
        '
        'Detail_Vorschau
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Grafik_Temp)
        Me.Name = "Detail_Vorschau"
        Me.Size = New System.Drawing.Size(330, 330)
        CType(Me.Grafik_Temp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Grafik_Temp As System.Windows.Forms.PictureBox

End Class
