<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form6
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
        Me.ButtonRefresh = New System.Windows.Forms.Button()
        Me.LV = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Location = New System.Drawing.Point(12, 12)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(210, 43)
        Me.ButtonRefresh.TabIndex = 0
        Me.ButtonRefresh.Text = "Обновить"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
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
        'Form6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.LV)
        Me.Controls.Add(Me.ButtonRefresh)
        Me.Name = "Form6"
        Me.Text = "Бесплатная программа для работы с УТМ ЕГАИС - накладные"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
    Friend WithEvents LV As System.Windows.Forms.ListView
End Class
