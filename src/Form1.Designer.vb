<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents Btn_Init As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Combo_Slot As System.Windows.Forms.ComboBox
    Friend WithEvents Panel_Send As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Btn_Clear1 As System.Windows.Forms.Button
    Friend WithEvents Btn_Send As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Btn_Clear2 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Text_Send As System.Windows.Forms.TextBox
    Friend WithEvents Text_Receive As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Btn_Init = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Combo_Slot = New System.Windows.Forms.ComboBox
        Me.Panel_Send = New System.Windows.Forms.Panel
        Me.Text_Send = New System.Windows.Forms.TextBox
        Me.Btn_Clear1 = New System.Windows.Forms.Button
        Me.Btn_Send = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Text_Receive = New System.Windows.Forms.TextBox
        Me.Btn_Clear2 = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.Panel_Send.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Btn_Init
        '
        Me.Btn_Init.Location = New System.Drawing.Point(509, 14)
        Me.Btn_Init.Name = "Btn_Init"
        Me.Btn_Init.Size = New System.Drawing.Size(100, 23)
        Me.Btn_Init.TabIndex = 11
        Me.Btn_Init.Text = "I-8120W Init"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 20)
        Me.Label1.Text = "Slot NO."
        '
        'Combo_Slot
        '
        Me.Combo_Slot.Items.Add("Slot 0")
        Me.Combo_Slot.Items.Add("Slot 1")
        Me.Combo_Slot.Items.Add("Slot 2")
        Me.Combo_Slot.Items.Add("Slot 3")
        Me.Combo_Slot.Items.Add("Slot 4")
        Me.Combo_Slot.Items.Add("Slot 5")
        Me.Combo_Slot.Items.Add("Slot 6")
        Me.Combo_Slot.Items.Add("Slot 7")
        Me.Combo_Slot.Location = New System.Drawing.Point(75, 14)
        Me.Combo_Slot.Name = "Combo_Slot"
        Me.Combo_Slot.Size = New System.Drawing.Size(87, 23)
        Me.Combo_Slot.TabIndex = 10
        '
        'Panel_Send
        '
        Me.Panel_Send.Controls.Add(Me.Text_Send)
        Me.Panel_Send.Controls.Add(Me.Btn_Clear1)
        Me.Panel_Send.Controls.Add(Me.Btn_Send)
        Me.Panel_Send.Location = New System.Drawing.Point(15, 59)
        Me.Panel_Send.Name = "Panel_Send"
        Me.Panel_Send.Size = New System.Drawing.Size(603, 124)
        '
        'Text_Send
        '
        Me.Text_Send.Location = New System.Drawing.Point(6, 12)
        Me.Text_Send.Multiline = True
        Me.Text_Send.Name = "Text_Send"
        Me.Text_Send.Size = New System.Drawing.Size(531, 98)
        Me.Text_Send.TabIndex = 2
        '
        'Btn_Clear1
        '
        Me.Btn_Clear1.Location = New System.Drawing.Point(543, 40)
        Me.Btn_Clear1.Name = "Btn_Clear1"
        Me.Btn_Clear1.Size = New System.Drawing.Size(51, 22)
        Me.Btn_Clear1.TabIndex = 1
        Me.Btn_Clear1.Text = "Clear"
        '
        'Btn_Send
        '
        Me.Btn_Send.Location = New System.Drawing.Point(543, 12)
        Me.Btn_Send.Name = "Btn_Send"
        Me.Btn_Send.Size = New System.Drawing.Size(51, 22)
        Me.Btn_Send.TabIndex = 1
        Me.Btn_Send.Text = "Send"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(21, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(174, 14)
        Me.Label2.Text = "Send Command to I-8120W"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Text_Receive)
        Me.Panel1.Controls.Add(Me.Btn_Clear2)
        Me.Panel1.Location = New System.Drawing.Point(15, 212)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(603, 124)
        '
        'Text_Receive
        '
        Me.Text_Receive.Location = New System.Drawing.Point(6, 12)
        Me.Text_Receive.Multiline = True
        Me.Text_Receive.Name = "Text_Receive"
        Me.Text_Receive.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Text_Receive.Size = New System.Drawing.Size(531, 98)
        Me.Text_Receive.TabIndex = 3
        '
        'Btn_Clear2
        '
        Me.Btn_Clear2.Location = New System.Drawing.Point(543, 12)
        Me.Btn_Clear2.Name = "Btn_Clear2"
        Me.Btn_Clear2.Size = New System.Drawing.Size(51, 22)
        Me.Btn_Clear2.TabIndex = 1
        Me.Btn_Clear2.Text = "Clear"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(21, 195)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(213, 14)
        Me.Label3.Text = "Receive Command from I-8120W"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(624, 350)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Btn_Init)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Combo_Slot)
        Me.Controls.Add(Me.Panel_Send)
        Me.Name = "Form1"
        Me.Text = "CANopen Demo For User-defined Firmware"
        Me.Panel_Send.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
