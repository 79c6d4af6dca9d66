<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonTTN = New System.Windows.Forms.Button()
        Me.LV = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'ButtonTTN
        '
        Me.ButtonTTN.Location = New System.Drawing.Point(12, 12)
        Me.ButtonTTN.Name = "ButtonTTN"
        Me.ButtonTTN.Size = New System.Drawing.Size(210, 43)
        Me.ButtonTTN.TabIndex = 0
        Me.ButtonTTN.Text = "Накладные..."
        Me.ButtonTTN.UseVisualStyleBackColor = True
        '
        'LV
        '
        Me.LV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LV.FullRowSelect = True
        Me.LV.HideSelection = False
        Me.LV.Location = New System.Drawing.Point(12, 61)
        Me.LV.MultiSelect = False
        Me.LV.Name = "LV"
        Me.LV.Size = New System.Drawing.Size(760, 388)
        Me.LV.TabIndex = 1
        Me.LV.UseCompatibleStateImageBehavior = False
        Me.LV.View = System.Windows.Forms.View.Details
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.LV)
        Me.Controls.Add(Me.ButtonTTN)
        Me.Name = "Form2"
        Me.Text = "Бесплатная программа для работы с УТМ ЕГАИС - справки Б"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonTTN As System.Windows.Forms.Button
    Friend WithEvents LV As System.Windows.Forms.ListView
End Class
