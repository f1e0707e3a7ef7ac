<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Ziffernblock
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonKomma = New UIControls.GlossyButton()
        Me.Button00 = New UIControls.GlossyButton()
        Me.Button0 = New UIControls.GlossyButton()
        Me.ButtonOK = New UIControls.GlossyButton()
        Me.Button9 = New UIControls.GlossyButton()
        Me.Button8 = New UIControls.GlossyButton()
        Me.Button7 = New UIControls.GlossyButton()
        Me.Button1 = New UIControls.GlossyButton()
        Me.Button2 = New UIControls.GlossyButton()
        Me.Button3 = New UIControls.GlossyButton()
        Me.Button4 = New UIControls.GlossyButton()
        Me.Button5 = New UIControls.GlossyButton()
        Me.Button6 = New UIControls.GlossyButton()
        Me.ButtonCL = New UIControls.GlossyButton()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelEingabe = New System.Windows.Forms.Label()
        Me.ButtonMinus = New UIControls.GlossyButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonKomma, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Button00, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Button0, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonOK, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Button9, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button8, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button7, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Button2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Button3, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Button4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Button5, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Button6, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonCL, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(300, 300)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ButtonKomma
        '
        Me.ButtonKomma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonKomma.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonKomma.ForeColor = System.Drawing.Color.White
        Me.ButtonKomma.GlossyColor = System.Drawing.Color.DimGray
        Me.ButtonKomma.Location = New System.Drawing.Point(151, 226)
        Me.ButtonKomma.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonKomma.Name = "ButtonKomma"
        Me.ButtonKomma.Size = New System.Drawing.Size(73, 73)
        Me.ButtonKomma.TabIndex = 14
        Me.ButtonKomma.Text = ","
        Me.ButtonKomma.UseVisualStyleBackColor = True
        '
        'Button00
        '
        Me.Button00.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button00.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button00.ForeColor = System.Drawing.Color.White
        Me.Button00.GlossyColor = System.Drawing.Color.DimGray
        Me.Button00.Location = New System.Drawing.Point(76, 226)
        Me.Button00.Margin = New System.Windows.Forms.Padding(1)
        Me.Button00.Name = "Button00"
        Me.Button00.Size = New System.Drawing.Size(73, 73)
        Me.Button00.TabIndex = 13
        Me.Button00.Text = "00"
        Me.Button00.UseVisualStyleBackColor = True
        '
        'Button0
        '
        Me.Button0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button0.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button0.ForeColor = System.Drawing.Color.White
        Me.Button0.GlossyColor = System.Drawing.Color.DimGray
        Me.Button0.Location = New System.Drawing.Point(1, 226)
        Me.Button0.Margin = New System.Windows.Forms.Padding(1)
        Me.Button0.Name = "Button0"
        Me.Button0.Size = New System.Drawing.Size(73, 73)
        Me.Button0.TabIndex = 12
        Me.Button0.Text = "0"
        Me.Button0.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonOK.ForeColor = System.Drawing.Color.Black
        Me.ButtonOK.GlossyColor = System.Drawing.Color.PaleGreen
        Me.ButtonOK.Location = New System.Drawing.Point(226, 76)
        Me.ButtonOK.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonOK.Name = "ButtonOK"
        Me.TableLayoutPanel1.SetRowSpan(Me.ButtonOK, 2)
        Me.ButtonOK.Size = New System.Drawing.Size(73, 148)
        Me.ButtonOK.TabIndex = 10
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = False
        '
        'Button9
        '
        Me.Button9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.ForeColor = System.Drawing.Color.White
        Me.Button9.GlossyColor = System.Drawing.Color.DimGray
        Me.Button9.Location = New System.Drawing.Point(151, 1)
        Me.Button9.Margin = New System.Windows.Forms.Padding(1)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(73, 73)
        Me.Button9.TabIndex = 8
        Me.Button9.Text = "9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.ForeColor = System.Drawing.Color.White
        Me.Button8.GlossyColor = System.Drawing.Color.DimGray
        Me.Button8.Location = New System.Drawing.Point(76, 1)
        Me.Button8.Margin = New System.Windows.Forms.Padding(1)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(73, 73)
        Me.Button8.TabIndex = 7
        Me.Button8.Text = "8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.ForeColor = System.Drawing.Color.White
        Me.Button7.GlossyColor = System.Drawing.Color.DimGray
        Me.Button7.Location = New System.Drawing.Point(1, 1)
        Me.Button7.Margin = New System.Windows.Forms.Padding(1)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(73, 73)
        Me.Button7.TabIndex = 6
        Me.Button7.Text = "7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.GlossyColor = System.Drawing.Color.DimGray
        Me.Button1.Location = New System.Drawing.Point(1, 151)
        Me.Button1.Margin = New System.Windows.Forms.Padding(1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 73)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.GlossyColor = System.Drawing.Color.DimGray
        Me.Button2.Location = New System.Drawing.Point(76, 151)
        Me.Button2.Margin = New System.Windows.Forms.Padding(1)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(73, 73)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.White
        Me.Button3.GlossyColor = System.Drawing.Color.DimGray
        Me.Button3.Location = New System.Drawing.Point(151, 151)
        Me.Button3.Margin = New System.Windows.Forms.Padding(1)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(73, 73)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.White
        Me.Button4.GlossyColor = System.Drawing.Color.DimGray
        Me.Button4.Location = New System.Drawing.Point(1, 76)
        Me.Button4.Margin = New System.Windows.Forms.Padding(1)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(73, 73)
        Me.Button4.TabIndex = 3
        Me.Button4.Text = "4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.Color.White
        Me.Button5.GlossyColor = System.Drawing.Color.DimGray
        Me.Button5.Location = New System.Drawing.Point(76, 76)
        Me.Button5.Margin = New System.Windows.Forms.Padding(1)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(73, 73)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.Color.White
        Me.Button6.GlossyColor = System.Drawing.Color.DimGray
        Me.Button6.Location = New System.Drawing.Point(151, 76)
        Me.Button6.Margin = New System.Windows.Forms.Padding(1)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(73, 73)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'ButtonCL
        '
        Me.ButtonCL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCL.ForeColor = System.Drawing.Color.White
        Me.ButtonCL.GlossyColor = System.Drawing.Color.IndianRed
        Me.ButtonCL.Location = New System.Drawing.Point(226, 226)
        Me.ButtonCL.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonCL.Name = "ButtonCL"
        Me.ButtonCL.Size = New System.Drawing.Size(73, 73)
        Me.ButtonCL.TabIndex = 11
        Me.ButtonCL.Text = "CL"
        Me.ButtonCL.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.LabelEingabe, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonMinus, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(225, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.07692!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.92308!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(75, 75)
        Me.TableLayoutPanel2.TabIndex = 15
        '
        'LabelEingabe
        '
        Me.LabelEingabe.AutoSize = True
        Me.LabelEingabe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelEingabe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEingabe.Location = New System.Drawing.Point(3, 0)
        Me.LabelEingabe.Name = "LabelEingabe"
        Me.LabelEingabe.Size = New System.Drawing.Size(69, 17)
        Me.LabelEingabe.TabIndex = 15
        Me.LabelEingabe.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonMinus
        '
        Me.ButtonMinus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonMinus.ForeColor = System.Drawing.Color.White
        Me.ButtonMinus.GlossyColor = System.Drawing.Color.DimGray
        Me.ButtonMinus.Location = New System.Drawing.Point(1, 18)
        Me.ButtonMinus.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonMinus.Name = "ButtonMinus"
        Me.ButtonMinus.Size = New System.Drawing.Size(73, 56)
        Me.ButtonMinus.TabIndex = 9
        Me.ButtonMinus.Text = "-"
        Me.ButtonMinus.UseVisualStyleBackColor = True
        '
        'Ziffernblock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "Ziffernblock"
        Me.Size = New System.Drawing.Size(300, 300)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ButtonKomma As UIControls.GlossyButton
    Friend WithEvents Button00 As UIControls.GlossyButton
    Friend WithEvents Button0 As UIControls.GlossyButton
    Friend WithEvents ButtonOK As UIControls.GlossyButton
    Friend WithEvents ButtonMinus As UIControls.GlossyButton
    Friend WithEvents Button9 As UIControls.GlossyButton
    Friend WithEvents Button8 As UIControls.GlossyButton
    Friend WithEvents Button7 As UIControls.GlossyButton
    Friend WithEvents Button1 As UIControls.GlossyButton
    Friend WithEvents Button2 As UIControls.GlossyButton
    Friend WithEvents Button3 As UIControls.GlossyButton
    Friend WithEvents Button4 As UIControls.GlossyButton
    Friend WithEvents Button5 As UIControls.GlossyButton
    Friend WithEvents Button6 As UIControls.GlossyButton
    Friend WithEvents ButtonCL As UIControls.GlossyButton
    Friend WithEvents LabelEingabe As Label
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
End Class
