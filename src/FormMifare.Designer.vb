<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMifare
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cboUIDType = New System.Windows.Forms.ComboBox()
        Me.cmbReader = New System.Windows.Forms.ComboBox()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.btnReadCard = New System.Windows.Forms.Button()
        Me.lblSmartCardReaderConnection = New System.Windows.Forms.Label()
        Me.txtCardNo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCardCount = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cboUIDType
        '
        Me.cboUIDType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUIDType.FormattingEnabled = True
        Me.cboUIDType.Items.AddRange(New Object() {"UID 4-Bytes", "UID 7-Bytes"})
        Me.cboUIDType.Location = New System.Drawing.Point(393, 3)
        Me.cboUIDType.Name = "cboUIDType"
        Me.cboUIDType.Size = New System.Drawing.Size(75, 21)
        Me.cboUIDType.TabIndex = 84
        Me.cboUIDType.Visible = False
        '
        'cmbReader
        '
        Me.cmbReader.FormattingEnabled = True
        Me.cmbReader.Location = New System.Drawing.Point(12, 3)
        Me.cmbReader.Name = "cmbReader"
        Me.cmbReader.Size = New System.Drawing.Size(224, 21)
        Me.cmbReader.TabIndex = 83
        Me.cmbReader.Visible = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(12, 141)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(456, 379)
        Me.RichTextBox1.TabIndex = 85
        Me.RichTextBox1.Text = ""
        '
        'btnReadCard
        '
        Me.btnReadCard.Location = New System.Drawing.Point(343, 88)
        Me.btnReadCard.Name = "btnReadCard"
        Me.btnReadCard.Size = New System.Drawing.Size(125, 47)
        Me.btnReadCard.TabIndex = 86
        Me.btnReadCard.Text = "Read Card"
        Me.btnReadCard.UseVisualStyleBackColor = True
        '
        'lblSmartCardReaderConnection
        '
        Me.lblSmartCardReaderConnection.AutoSize = True
        Me.lblSmartCardReaderConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblSmartCardReaderConnection.ForeColor = System.Drawing.Color.Red
        Me.lblSmartCardReaderConnection.Location = New System.Drawing.Point(12, 30)
        Me.lblSmartCardReaderConnection.Name = "lblSmartCardReaderConnection"
        Me.lblSmartCardReaderConnection.Size = New System.Drawing.Size(239, 16)
        Me.lblSmartCardReaderConnection.TabIndex = 87
        Me.lblSmartCardReaderConnection.Text = "Mifare Card Reader Not Detected"
        '
        'txtCardNo
        '
        Me.txtCardNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtCardNo.Location = New System.Drawing.Point(15, 88)
        Me.txtCardNo.Name = "txtCardNo"
        Me.txtCardNo.Size = New System.Drawing.Size(311, 22)
        Me.txtCardNo.TabIndex = 88
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 122)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 16)
        Me.Label1.TabIndex = 89
        Me.Label1.Text = "Total Card:"
        '
        'lblCardCount
        '
        Me.lblCardCount.AutoSize = True
        Me.lblCardCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblCardCount.Location = New System.Drawing.Point(86, 122)
        Me.lblCardCount.Name = "lblCardCount"
        Me.lblCardCount.Size = New System.Drawing.Size(15, 16)
        Me.lblCardCount.TabIndex = 90
        Me.lblCardCount.Text = "0"
        '
        'FormMifare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 532)
        Me.Controls.Add(Me.lblCardCount)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtCardNo)
        Me.Controls.Add(Me.lblSmartCardReaderConnection)
        Me.Controls.Add(Me.btnReadCard)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.cboUIDType)
        Me.Controls.Add(Me.cmbReader)
        Me.Name = "FormMifare"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Read Mifare Card"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboUIDType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbReader As System.Windows.Forms.ComboBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents btnReadCard As System.Windows.Forms.Button
    Friend WithEvents lblSmartCardReaderConnection As System.Windows.Forms.Label
    Friend WithEvents txtCardNo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCardCount As System.Windows.Forms.Label

End Class
