<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ОткрытьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПерейтиНаСаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкрытьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДеньToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДняToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НаНеделюToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.НавсегдаToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыходToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.НаДеньToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.На3ДняToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НаНеделюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НавсегдаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ОткрытьToolStripMenuItem, Me.ToolStripMenuItem1, Me.ПерейтиНаСаToolStripMenuItem, Me.ToolStripMenuItem2, Me.СкрытьToolStripMenuItem, Me.ToolStripMenuItem3, Me.ВыходToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(259, 132)
        '
        'ОткрытьToolStripMenuItem
        '
        Me.ОткрытьToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ОткрытьToolStripMenuItem.Name = "ОткрытьToolStripMenuItem"
        Me.ОткрытьToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ОткрытьToolStripMenuItem.Text = "&Открыть"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(255, 6)
        '
        'ПерейтиНаСаToolStripMenuItem
        '
        Me.ПерейтиНаСаToolStripMenuItem.Name = "ПерейтиНаСаToolStripMenuItem"
        Me.ПерейтиНаСаToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ПерейтиНаСаToolStripMenuItem.Text = "Перейти на страницу скачивания"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(255, 6)
        '
        'СкрытьToolStripMenuItem
        '
        Me.СкрытьToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДеньToolStripMenuItem, Me.ДняToolStripMenuItem, Me.НаНеделюToolStripMenuItem1, Me.НавсегдаToolStripMenuItem1})
        Me.СкрытьToolStripMenuItem.Name = "СкрытьToolStripMenuItem"
        Me.СкрытьToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.СкрытьToolStripMenuItem.Text = "Скрыть ..."
        '
        'ДеньToolStripMenuItem
        '
        Me.ДеньToolStripMenuItem.Name = "ДеньToolStripMenuItem"
        Me.ДеньToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ДеньToolStripMenuItem.Text = "... на день"
        '
        'ДняToolStripMenuItem
        '
        Me.ДняToolStripMenuItem.Name = "ДняToolStripMenuItem"
        Me.ДняToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ДняToolStripMenuItem.Text = "... на 3 дня"
        '
        'НаНеделюToolStripMenuItem1
        '
        Me.НаНеделюToolStripMenuItem1.Name = "НаНеделюToolStripMenuItem1"
        Me.НаНеделюToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.НаНеделюToolStripMenuItem1.Text = "... на неделю"
        '
        'НавсегдаToolStripMenuItem1
        '
        Me.НавсегдаToolStripMenuItem1.Name = "НавсегдаToolStripMenuItem1"
        Me.НавсегдаToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.НавсегдаToolStripMenuItem1.Text = "... навсегда"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(255, 6)
        '
        'ВыходToolStripMenuItem
        '
        Me.ВыходToolStripMenuItem.Name = "ВыходToolStripMenuItem"
        Me.ВыходToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ВыходToolStripMenuItem.Text = "Вы&ход"
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Label2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 19)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Label3"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(16, 145)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(105, 32)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Перейти"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(173, 145)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(105, 32)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Скрыть... ↓"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.НаДеньToolStripMenuItem, Me.На3ДняToolStripMenuItem, Me.НаНеделюToolStripMenuItem, Me.НавсегдаToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(135, 92)
        '
        'НаДеньToolStripMenuItem
        '
        Me.НаДеньToolStripMenuItem.Name = "НаДеньToolStripMenuItem"
        Me.НаДеньToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.НаДеньToolStripMenuItem.Text = "На день"
        '
        'На3ДняToolStripMenuItem
        '
        Me.На3ДняToolStripMenuItem.Name = "На3ДняToolStripMenuItem"
        Me.На3ДняToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.На3ДняToolStripMenuItem.Text = "На 3 дня"
        '
        'НаНеделюToolStripMenuItem
        '
        Me.НаНеделюToolStripMenuItem.Name = "НаНеделюToolStripMenuItem"
        Me.НаНеделюToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.НаНеделюToolStripMenuItem.Text = "На неделю"
        '
        'НавсегдаToolStripMenuItem
        '
        Me.НавсегдаToolStripMenuItem.Name = "НавсегдаToolStripMenuItem"
        Me.НавсегдаToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.НавсегдаToolStripMenuItem.Text = "Навсегда"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(290, 189)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Opacity = 0.95R
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents Label1 As Label
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ОткрытьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ПерейтиНаСаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents ВыходToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents НаДеньToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents На3ДняToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents НаНеделюToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents НавсегдаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents СкрытьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ДеньToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ДняToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents НаНеделюToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents НавсегдаToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
End Class
